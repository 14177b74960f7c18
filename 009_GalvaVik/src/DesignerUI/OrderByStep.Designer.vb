Namespace DesignerUI
Partial Class OrderByStep
    Inherits PageBuilderBaseWizardStep

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If ( _
                Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents rbtnSort1Descending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSort1Ascending As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSort1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSort1 As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblAscending As System.Windows.Forms.Label
    Friend WithEvents lblDescending As System.Windows.Forms.Label
    Friend WithEvents pnlDirection1 As System.Windows.Forms.Panel
    Friend WithEvents pnlDirection2 As System.Windows.Forms.Panel
    Friend WithEvents rbtnSort2Ascending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSort2Descending As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSort2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSort2 As System.Windows.Forms.Label
    Friend WithEvents pnlDirection3 As System.Windows.Forms.Panel
    Friend WithEvents rbtnSort3Ascending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSort3Descending As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSort3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSort3 As System.Windows.Forms.Label
    Friend WithEvents pnlDirection4 As System.Windows.Forms.Panel
    Friend WithEvents rbtnSort4Ascending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSort4Descending As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSort4 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSort4 As System.Windows.Forms.Label
    Friend WithEvents pnlDirection5 As System.Windows.Forms.Panel
    Friend WithEvents rbtnSort5Ascending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSort5Descending As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSort5 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSort5 As System.Windows.Forms.Label
    Friend WithEvents InfoTip1 As GalvaVik.DesignerUI.InfoTip

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OrderByStep))
        Me.InfoTip1 = New GalvaVik.DesignerUI.InfoTip
        Me.rbtnSort1Descending = New System.Windows.Forms.RadioButton
        Me.rbtnSort1Ascending = New System.Windows.Forms.RadioButton
        Me.cmbSort1 = New System.Windows.Forms.ComboBox
        Me.lblSort1 = New System.Windows.Forms.Label
        Me.lblWarning = New System.Windows.Forms.Label
        Me.lblAscending = New System.Windows.Forms.Label
        Me.lblDescending = New System.Windows.Forms.Label
        Me.pnlDirection1 = New System.Windows.Forms.Panel
        Me.pnlDirection2 = New System.Windows.Forms.Panel
        Me.rbtnSort2Ascending = New System.Windows.Forms.RadioButton
        Me.rbtnSort2Descending = New System.Windows.Forms.RadioButton
        Me.cmbSort2 = New System.Windows.Forms.ComboBox
        Me.lblSort2 = New System.Windows.Forms.Label
        Me.pnlDirection3 = New System.Windows.Forms.Panel
        Me.rbtnSort3Ascending = New System.Windows.Forms.RadioButton
        Me.rbtnSort3Descending = New System.Windows.Forms.RadioButton
        Me.cmbSort3 = New System.Windows.Forms.ComboBox
        Me.lblSort3 = New System.Windows.Forms.Label
        Me.pnlDirection4 = New System.Windows.Forms.Panel
        Me.rbtnSort4Ascending = New System.Windows.Forms.RadioButton
        Me.rbtnSort4Descending = New System.Windows.Forms.RadioButton
        Me.cmbSort4 = New System.Windows.Forms.ComboBox
        Me.lblSort4 = New System.Windows.Forms.Label
        Me.pnlDirection5 = New System.Windows.Forms.Panel
        Me.rbtnSort5Ascending = New System.Windows.Forms.RadioButton
        Me.rbtnSort5Descending = New System.Windows.Forms.RadioButton
        Me.cmbSort5 = New System.Windows.Forms.ComboBox
        Me.lblSort5 = New System.Windows.Forms.Label
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlDirection1.SuspendLayout()
        Me.pnlDirection2.SuspendLayout()
        Me.pnlDirection3.SuspendLayout()
        Me.pnlDirection4.SuspendLayout()
        Me.pnlDirection5.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbxBulb
        '
        Me.Controls.Remove(Me.pbxBulb)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
        Me.lblStepDescription.Text = "Select fields to sort"
        '
        'InfoTip1
        '
        Me.InfoTip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfoTip1.Location = New System.Drawing.Point(0, 241)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(24, 13)
        Me.InfoTip1.TabIndex = 2
        '
        'rbtnSort1Descending
        '
        Me.rbtnSort1Descending.AutoSize = True
        Me.rbtnSort1Descending.Location = New System.Drawing.Point(86, 6)
        Me.rbtnSort1Descending.Name = "rbtnSort1Descending"
        Me.rbtnSort1Descending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort1Descending.TabIndex = 1
        '
        'rbtnSort1Ascending
        '
        Me.rbtnSort1Ascending.AutoSize = True
        Me.rbtnSort1Ascending.Location = New System.Drawing.Point(21, 6)
        Me.rbtnSort1Ascending.Name = "rbtnSort1Ascending"
        Me.rbtnSort1Ascending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort1Ascending.TabIndex = 0
        '
        'cmbSort1
        '
        Me.cmbSort1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort1.Location = New System.Drawing.Point(89, 39)
        Me.cmbSort1.MaxDropDownItems = 22
        Me.cmbSort1.Name = "cmbSort1"
        Me.cmbSort1.Size = New System.Drawing.Size(338, 21)
        Me.cmbSort1.TabIndex = 27
        '
        'lblSort1
        '
        Me.lblSort1.AutoSize = True
        Me.lblSort1.Location = New System.Drawing.Point(16, 42)
        Me.lblSort1.Name = "lblSort1"
        Me.lblSort1.Size = New System.Drawing.Size(63, 13)
        Me.lblSort1.TabIndex = 26
        Me.lblSort1.Text = "Sort Field &1:"
        Me.lblSort1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(28, 216)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(545, 46)
        Me.lblWarning.TabIndex = 31
        Me.lblWarning.Text = "Note: only sortable database field types are listed." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Best performance is achieve" & _
            "d when sorting on unique, indexed fields."
        '
        'lblAscending
        '
        Me.lblAscending.AutoSize = True
        Me.lblAscending.Location = New System.Drawing.Point(434, 23)
        Me.lblAscending.Name = "lblAscending"
        Me.lblAscending.Size = New System.Drawing.Size(57, 13)
        Me.lblAscending.TabIndex = 32
        Me.lblAscending.Text = "Ascending"
        '
        'lblDescending
        '
        Me.lblDescending.AutoSize = True
        Me.lblDescending.Location = New System.Drawing.Point(496, 23)
        Me.lblDescending.Name = "lblDescending"
        Me.lblDescending.Size = New System.Drawing.Size(64, 13)
        Me.lblDescending.TabIndex = 33
        Me.lblDescending.Text = "Descending"
        '
        'pnlDirection1
        '
        Me.pnlDirection1.Controls.Add(Me.rbtnSort1Ascending)
        Me.pnlDirection1.Controls.Add(Me.rbtnSort1Descending)
        Me.pnlDirection1.Location = New System.Drawing.Point(433, 38)
        Me.pnlDirection1.Name = "pnlDirection1"
        Me.pnlDirection1.Size = New System.Drawing.Size(128, 25)
        Me.pnlDirection1.TabIndex = 34
        '
        'pnlDirection2
        '
        Me.pnlDirection2.Controls.Add(Me.rbtnSort2Ascending)
        Me.pnlDirection2.Controls.Add(Me.rbtnSort2Descending)
        Me.pnlDirection2.Location = New System.Drawing.Point(433, 70)
        Me.pnlDirection2.Name = "pnlDirection2"
        Me.pnlDirection2.Size = New System.Drawing.Size(128, 25)
        Me.pnlDirection2.TabIndex = 37
        '
        'rbtnSort2Ascending
        '
        Me.rbtnSort2Ascending.AutoSize = True
        Me.rbtnSort2Ascending.Location = New System.Drawing.Point(21, 6)
        Me.rbtnSort2Ascending.Name = "rbtnSort2Ascending"
        Me.rbtnSort2Ascending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort2Ascending.TabIndex = 0
        '
        'rbtnSort2Descending
        '
        Me.rbtnSort2Descending.AutoSize = True
        Me.rbtnSort2Descending.Location = New System.Drawing.Point(86, 6)
        Me.rbtnSort2Descending.Name = "rbtnSort2Descending"
        Me.rbtnSort2Descending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort2Descending.TabIndex = 1
        '
        'cmbSort2
        '
        Me.cmbSort2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort2.Location = New System.Drawing.Point(89, 71)
        Me.cmbSort2.MaxDropDownItems = 22
        Me.cmbSort2.Name = "cmbSort2"
        Me.cmbSort2.Size = New System.Drawing.Size(338, 21)
        Me.cmbSort2.TabIndex = 36
        '
        'lblSort2
        '
        Me.lblSort2.AutoSize = True
        Me.lblSort2.Location = New System.Drawing.Point(16, 74)
        Me.lblSort2.Name = "lblSort2"
        Me.lblSort2.Size = New System.Drawing.Size(63, 13)
        Me.lblSort2.TabIndex = 35
        Me.lblSort2.Text = "Sort Field &2:"
        Me.lblSort2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlDirection3
        '
        Me.pnlDirection3.Controls.Add(Me.rbtnSort3Ascending)
        Me.pnlDirection3.Controls.Add(Me.rbtnSort3Descending)
        Me.pnlDirection3.Location = New System.Drawing.Point(433, 103)
        Me.pnlDirection3.Name = "pnlDirection3"
        Me.pnlDirection3.Size = New System.Drawing.Size(128, 25)
        Me.pnlDirection3.TabIndex = 40
        '
        'rbtnSort3Ascending
        '
        Me.rbtnSort3Ascending.AutoSize = True
        Me.rbtnSort3Ascending.Location = New System.Drawing.Point(21, 6)
        Me.rbtnSort3Ascending.Name = "rbtnSort3Ascending"
        Me.rbtnSort3Ascending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort3Ascending.TabIndex = 0
        '
        'rbtnSort3Descending
        '
        Me.rbtnSort3Descending.AutoSize = True
        Me.rbtnSort3Descending.Location = New System.Drawing.Point(86, 6)
        Me.rbtnSort3Descending.Name = "rbtnSort3Descending"
        Me.rbtnSort3Descending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort3Descending.TabIndex = 1
        '
        'cmbSort3
        '
        Me.cmbSort3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort3.Location = New System.Drawing.Point(89, 104)
        Me.cmbSort3.MaxDropDownItems = 22
        Me.cmbSort3.Name = "cmbSort3"
        Me.cmbSort3.Size = New System.Drawing.Size(338, 21)
        Me.cmbSort3.TabIndex = 39
        '
        'lblSort3
        '
        Me.lblSort3.AutoSize = True
        Me.lblSort3.Location = New System.Drawing.Point(16, 107)
        Me.lblSort3.Name = "lblSort3"
        Me.lblSort3.Size = New System.Drawing.Size(63, 13)
        Me.lblSort3.TabIndex = 38
        Me.lblSort3.Text = "Sort Field &3:"
        Me.lblSort3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlDirection4
        '
        Me.pnlDirection4.Controls.Add(Me.rbtnSort4Ascending)
        Me.pnlDirection4.Controls.Add(Me.rbtnSort4Descending)
        Me.pnlDirection4.Location = New System.Drawing.Point(433, 138)
        Me.pnlDirection4.Name = "pnlDirection4"
        Me.pnlDirection4.Size = New System.Drawing.Size(128, 25)
        Me.pnlDirection4.TabIndex = 43
        '
        'rbtnSort4Ascending
        '
        Me.rbtnSort4Ascending.AutoSize = True
        Me.rbtnSort4Ascending.Location = New System.Drawing.Point(21, 6)
        Me.rbtnSort4Ascending.Name = "rbtnSort4Ascending"
        Me.rbtnSort4Ascending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort4Ascending.TabIndex = 0
        '
        'rbtnSort4Descending
        '
        Me.rbtnSort4Descending.AutoSize = True
        Me.rbtnSort4Descending.Location = New System.Drawing.Point(86, 6)
        Me.rbtnSort4Descending.Name = "rbtnSort4Descending"
        Me.rbtnSort4Descending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort4Descending.TabIndex = 1
        '
        'cmbSort4
        '
        Me.cmbSort4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort4.Location = New System.Drawing.Point(89, 139)
        Me.cmbSort4.MaxDropDownItems = 22
        Me.cmbSort4.Name = "cmbSort4"
        Me.cmbSort4.Size = New System.Drawing.Size(338, 21)
        Me.cmbSort4.TabIndex = 42
        '
        'lblSort4
        '
        Me.lblSort4.AutoSize = True
        Me.lblSort4.Location = New System.Drawing.Point(16, 142)
        Me.lblSort4.Name = "lblSort4"
        Me.lblSort4.Size = New System.Drawing.Size(63, 13)
        Me.lblSort4.TabIndex = 41
        Me.lblSort4.Text = "Sort Field &4:"
        Me.lblSort4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlDirection5
        '
        Me.pnlDirection5.Controls.Add(Me.rbtnSort5Ascending)
        Me.pnlDirection5.Controls.Add(Me.rbtnSort5Descending)
        Me.pnlDirection5.Location = New System.Drawing.Point(433, 171)
        Me.pnlDirection5.Name = "pnlDirection5"
        Me.pnlDirection5.Size = New System.Drawing.Size(128, 25)
        Me.pnlDirection5.TabIndex = 46
        '
        'rbtnSort5Ascending
        '
        Me.rbtnSort5Ascending.AutoSize = True
        Me.rbtnSort5Ascending.Location = New System.Drawing.Point(21, 6)
        Me.rbtnSort5Ascending.Name = "rbtnSort5Ascending"
        Me.rbtnSort5Ascending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort5Ascending.TabIndex = 0
        '
        'rbtnSort5Descending
        '
        Me.rbtnSort5Descending.AutoSize = True
        Me.rbtnSort5Descending.Location = New System.Drawing.Point(86, 6)
        Me.rbtnSort5Descending.Name = "rbtnSort5Descending"
        Me.rbtnSort5Descending.Size = New System.Drawing.Size(14, 13)
        Me.rbtnSort5Descending.TabIndex = 1
        '
        'cmbSort5
        '
        Me.cmbSort5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSort5.Location = New System.Drawing.Point(89, 172)
        Me.cmbSort5.MaxDropDownItems = 22
        Me.cmbSort5.Name = "cmbSort5"
        Me.cmbSort5.Size = New System.Drawing.Size(338, 21)
        Me.cmbSort5.TabIndex = 45
        '
        'lblSort5
        '
        Me.lblSort5.AutoSize = True
        Me.lblSort5.Location = New System.Drawing.Point(16, 175)
        Me.lblSort5.Name = "lblSort5"
        Me.lblSort5.Size = New System.Drawing.Size(63, 13)
        Me.lblSort5.TabIndex = 44
        Me.lblSort5.Text = "Sort Field &5:"
        Me.lblSort5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OrderByStep
        '
        Me.Controls.Add(Me.InfoTip1)
        Me.Controls.Add(Me.pnlDirection5)
        Me.Controls.Add(Me.cmbSort5)
        Me.Controls.Add(Me.lblSort5)
        Me.Controls.Add(Me.pnlDirection4)
        Me.Controls.Add(Me.cmbSort4)
        Me.Controls.Add(Me.lblSort4)
        Me.Controls.Add(Me.pnlDirection3)
        Me.Controls.Add(Me.cmbSort3)
        Me.Controls.Add(Me.lblSort3)
        Me.Controls.Add(Me.pnlDirection2)
        Me.Controls.Add(Me.cmbSort2)
        Me.Controls.Add(Me.lblSort2)
        Me.Controls.Add(Me.pnlDirection1)
        Me.Controls.Add(Me.lblDescending)
        Me.Controls.Add(Me.lblAscending)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmbSort1)
        Me.Controls.Add(Me.lblSort1)
        Me.Name = "OrderByStep"
        Me.NextStep = "QueryFinishStep"
        Me.PreviousStep = "FilterStep"
        Me.Size = New System.Drawing.Size(602, 286)
        Me.StepDescription = "Select fields to sort"
        Me.StepTitle = "Sort"
        Me.Controls.SetChildIndex(Me.lblSort1, 0)
        Me.Controls.SetChildIndex(Me.cmbSort1, 0)
        Me.Controls.SetChildIndex(Me.lblWarning, 0)
        Me.Controls.SetChildIndex(Me.lblAscending, 0)
        Me.Controls.SetChildIndex(Me.lblDescending, 0)
        Me.Controls.SetChildIndex(Me.pnlDirection1, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lblSort2, 0)
        Me.Controls.SetChildIndex(Me.cmbSort2, 0)
        Me.Controls.SetChildIndex(Me.pnlDirection2, 0)
        Me.Controls.SetChildIndex(Me.lblSort3, 0)
        Me.Controls.SetChildIndex(Me.cmbSort3, 0)
        Me.Controls.SetChildIndex(Me.pnlDirection3, 0)
        Me.Controls.SetChildIndex(Me.lblSort4, 0)
        Me.Controls.SetChildIndex(Me.cmbSort4, 0)
        Me.Controls.SetChildIndex(Me.pnlDirection4, 0)
        Me.Controls.SetChildIndex(Me.lblSort5, 0)
        Me.Controls.SetChildIndex(Me.cmbSort5, 0)
        Me.Controls.SetChildIndex(Me.pnlDirection5, 0)
        Me.Controls.SetChildIndex(Me.InfoTip1, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlDirection1.ResumeLayout(False)
        Me.pnlDirection1.PerformLayout()
        Me.pnlDirection2.ResumeLayout(False)
        Me.pnlDirection2.PerformLayout()
        Me.pnlDirection3.ResumeLayout(False)
        Me.pnlDirection3.PerformLayout()
        Me.pnlDirection4.ResumeLayout(False)
        Me.pnlDirection4.PerformLayout()
        Me.pnlDirection5.ResumeLayout(False)
        Me.pnlDirection5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
