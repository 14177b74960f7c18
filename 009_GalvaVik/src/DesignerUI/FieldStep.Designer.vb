Imports BaseClasses.Utils
Imports System.Drawing
Imports System.ComponentModel
Imports GalvaVik.DesignerUI
Imports System.Web.UI.WebControls

Imports System.Collections

Namespace DesignerUI
	Partial Friend Class FieldStep
		Inherits PageBuilderBaseWizardStep
#Region " Windows Form Designer generated code "

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		'Component overrides dispose to clean up component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub
        Friend WithEvents btnRename As System.Windows.Forms.Button

		' The following declarations should remain completely confined
		' to code in only this file so we only show a subset of the 
		' properties at design time in the Windows Forms Designer.
		Friend WithEvents tvLeft As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
		Friend WithEvents btnRemove As System.Windows.Forms.Button
		Friend WithEvents btnAdd As System.Windows.Forms.Button
		Friend WithEvents lblSelectedTablesViewsFields As System.Windows.Forms.Label
		Friend WithEvents lbRight As System.Windows.Forms.ListBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
		Friend WithEvents ttpMoveButtons As InfoTip
		Friend WithEvents btnMoveDown As System.Windows.Forms.Button
		Friend WithEvents btnMoveUp As System.Windows.Forms.Button
		Friend WithEvents btnMoveTop As System.Windows.Forms.Button
		Friend WithEvents btnMoveBottom As System.Windows.Forms.Button
		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim res As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldStep))
            Me.lblSelectedTablesViewsFields = New System.Windows.Forms.Label
            Me.tvLeft = New GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
            Me.lbRight = New System.Windows.Forms.ListBox
            Me.btnRemove = New System.Windows.Forms.Button
            Me.btnAdd = New System.Windows.Forms.Button
            Me.Label1 = New System.Windows.Forms.Label
            Me.ttpMoveButtons = New InfoTip
            Me.btnMoveDown = New System.Windows.Forms.Button
            Me.btnMoveUp = New System.Windows.Forms.Button
            Me.btnMoveTop = New System.Windows.Forms.Button
            Me.btnMoveBottom = New System.Windows.Forms.Button
            Me.btnRename = New System.Windows.Forms.Button
            Me.pnlStepDescription.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.pnlStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlStepDescription.Size = New System.Drawing.Size(264, 16)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Size = New System.Drawing.Size(535, 16)
            Me.lblStepDescription.Text = "Choose the fields to display in the panel."
            '
            'lblSelectedTablesViewsFields
            '
            Me.lblSelectedTablesViewsFields.AutoSize = True
            Me.lblSelectedTablesViewsFields.Location = New System.Drawing.Point(14, 35)
            Me.lblSelectedTablesViewsFields.Name = "lblSelectedTablesViewsFields"
            Me.lblSelectedTablesViewsFields.Size = New System.Drawing.Size(80, 13)
            Me.lblSelectedTablesViewsFields.TabIndex = 19
            Me.lblSelectedTablesViewsFields.Text = "&Available fields:"
            '
            'tvLeft
            '
            Me.tvLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.tvLeft.HideSelection = False
            Me.tvLeft.Location = New System.Drawing.Point(13, 50)
            Me.tvLeft.MultiSelection = True
            Me.tvLeft.Name = "tvLeft"
            Me.tvLeft.SelectedNodes = CType(res.GetObject("tvLeft.SelectedNodes"), System.Collections.ArrayList)
            Me.tvLeft.Size = New System.Drawing.Size(299, 465)
            Me.tvLeft.TabIndex = 20
            '
            'lbRight
            '
            Me.lbRight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lbRight.HorizontalScrollbar = True
            Me.lbRight.Location = New System.Drawing.Point(348, 50)
            Me.lbRight.Name = "lbRight"
            Me.lbRight.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            Me.lbRight.Size = New System.Drawing.Size(229, 465)
            Me.lbRight.TabIndex = 24
            '
            'ttpMoveButtons
            '
            Me.ttpMoveButtons.Location = New System.Drawing.Point(561, 523)
            Me.ttpMoveButtons.Name = "ttpMoveButtons"
            Me.ttpMoveButtons.Size = New System.Drawing.Size(16, 16)
            Me.ttpMoveButtons.TabIndex = 36
            '
            'btnRemove
            '
            Me.btnRemove.Image = CType(res.GetObject("btnRemove.Image"), System.Drawing.Image)
            Me.btnRemove.Location = New System.Drawing.Point(318, 134)
            Me.btnRemove.Name = "btnRemove"
            Me.btnRemove.Size = New System.Drawing.Size(24, 23)
            Me.btnRemove.TabIndex = 22
            '
            'btnAdd
            '
            Me.btnAdd.Image = CType(res.GetObject("btnAdd.Image"), System.Drawing.Image)
            Me.btnAdd.Location = New System.Drawing.Point(318, 110)
            Me.btnAdd.Name = "btnAdd"
            Me.btnAdd.Size = New System.Drawing.Size(24, 23)
            Me.btnAdd.TabIndex = 21
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(345, 35)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(190, 13)
            Me.Label1.TabIndex = 23
            Me.Label1.Text = "F&ields to display in the panel:"
            '
            'btnMoveDown
            '
            Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnMoveDown.Enabled = False
            Me.btnMoveDown.Image = CType(res.GetObject("btnMoveDown.Image"), System.Drawing.Image)
            Me.btnMoveDown.Location = New System.Drawing.Point(427, 520)
            Me.btnMoveDown.Name = "btnMoveDown"
            Me.btnMoveDown.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveDown.TabIndex = 33
            '
            'btnMoveUp
            '
            Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnMoveUp.Enabled = False
            Me.btnMoveUp.Image = CType(res.GetObject("btnMoveUp.Image"), System.Drawing.Image)
            Me.btnMoveUp.Location = New System.Drawing.Point(397, 520)
            Me.btnMoveUp.Name = "btnMoveUp"
            Me.btnMoveUp.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveUp.TabIndex = 32
            '
            'btnMoveTop
            '
            Me.btnMoveTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnMoveTop.Enabled = False
            Me.btnMoveTop.Image = CType(res.GetObject("btnMoveTop.Image"), System.Drawing.Image)
            Me.btnMoveTop.Location = New System.Drawing.Point(367, 520)
            Me.btnMoveTop.Name = "btnMoveTop"
            Me.btnMoveTop.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveTop.TabIndex = 31
            '
            'btnMoveBottom
            '
            Me.btnMoveBottom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnMoveBottom.Enabled = False
            Me.btnMoveBottom.Image = CType(res.GetObject("btnMoveBottom.Image"), System.Drawing.Image)
            Me.btnMoveBottom.Location = New System.Drawing.Point(457, 520)
            Me.btnMoveBottom.Name = "btnMoveBottom"
            Me.btnMoveBottom.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveBottom.TabIndex = 34
            '
            'btnRename
            '
            Me.btnRename.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnRename.Enabled = False
            Me.btnRename.Location = New System.Drawing.Point(484, 520)
            Me.btnRename.Name = "btnRename"
            Me.btnRename.Size = New System.Drawing.Size(71, 23)
            Me.btnRename.TabIndex = 35
            Me.btnRename.Text = "Rename..."
            Me.btnRename.Visible = False
            '
            'FieldStep
            '
            Me.Controls.Add(Me.btnRename)
            Me.Controls.Add(Me.tvLeft)
            Me.Controls.Add(Me.btnMoveTop)
            Me.Controls.Add(Me.btnMoveBottom)
            Me.Controls.Add(Me.btnMoveDown)
            Me.Controls.Add(Me.btnMoveUp)
            Me.Controls.Add(Me.ttpMoveButtons)
            Me.Controls.Add(Me.btnRemove)
            Me.Controls.Add(Me.btnAdd)
            Me.Controls.Add(Me.lbRight)
            Me.Controls.Add(Me.lblSelectedTablesViewsFields)
            Me.Controls.Add(Me.Label1)
            Me.Name = "FieldStep"
            Me.NextStep = "ShowStep"
            Me.PreviousStep = "JoinStep2"
            Me.Size = New System.Drawing.Size(593, 546)
            Me.StepDescription = "Choose which fields to display in the panel."
            Me.StepTitle = "Fields"
            Me.Controls.SetChildIndex(Me.Label1, 0)
            Me.Controls.SetChildIndex(Me.lblSelectedTablesViewsFields, 0)
            Me.Controls.SetChildIndex(Me.lbRight, 0)
            Me.Controls.SetChildIndex(Me.btnAdd, 0)
            Me.Controls.SetChildIndex(Me.btnRemove, 0)
            Me.Controls.SetChildIndex(Me.ttpMoveButtons, 0)
            Me.Controls.SetChildIndex(Me.btnMoveUp, 0)
            Me.Controls.SetChildIndex(Me.btnMoveDown, 0)
            Me.Controls.SetChildIndex(Me.btnMoveBottom, 0)
            Me.Controls.SetChildIndex(Me.btnMoveTop, 0)
            Me.Controls.SetChildIndex(Me.tvLeft, 0)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.Controls.SetChildIndex(Me.btnRename, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

		End Sub

#End Region


	End Class
End Namespace
