Namespace DesignerUI
Partial Friend Class InitialValueBinder
    Inherits GalvaVik.DesignerUI.TagBinderBase

#Region "Class Member Declarations"

    Friend WithEvents gbxField As ClippedGroupBox
    Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents gbxIntialValue As ClippedGroupBox
	Friend WithEvents pnlInitialValues As System.Windows.Forms.Panel
	Friend WithEvents rbtnNoSpecialValue As System.Windows.Forms.RadioButton
	Friend WithEvents rbtnTodaysDate As System.Windows.Forms.RadioButton
	Friend WithEvents rbtnLoggedInUserID As System.Windows.Forms.RadioButton
	Friend WithEvents txtSVDB As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents rbtnURLParam As System.Windows.Forms.RadioButton
	Friend WithEvents txtURLParam As System.Windows.Forms.TextBox
	Friend WithEvents rbtnCustomFunction As System.Windows.Forms.RadioButton
	Friend WithEvents txtConstant As System.Windows.Forms.TextBox
	Friend WithEvents rbtnConstant As System.Windows.Forms.RadioButton
	Friend WithEvents ttpInitialValueExplanation As InfoTip
    Friend WithEvents rbtnTodaysDateOnly As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents pbxCustomFunctionHelp As System.Windows.Forms.PictureBox
	Friend WithEvents pbxURLQueryStringHelp As System.Windows.Forms.PictureBox
	Friend WithEvents lblTableField As System.Windows.Forms.Label
	Friend WithEvents lblTableFieldLabel As System.Windows.Forms.Label
	Friend WithEvents lblNoTableField As System.Windows.Forms.Label
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

#End Region

    ' user control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InitialValueBinder))
		Me.gbxField = New ClippedGroupBox
		Me.ttpToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.gbxIntialValue = New ClippedGroupBox
		Me.pnlInitialValues = New System.Windows.Forms.Panel
		Me.pbxURLQueryStringHelp = New System.Windows.Forms.PictureBox
		Me.pbxCustomFunctionHelp = New System.Windows.Forms.PictureBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.rbtnTodaysDateOnly = New System.Windows.Forms.RadioButton
		Me.txtSVDB = New System.Windows.Forms.TextBox
		Me.txtConstant = New System.Windows.Forms.TextBox
		Me.rbtnConstant = New System.Windows.Forms.RadioButton
		Me.txtURLParam = New System.Windows.Forms.TextBox
		Me.rbtnURLParam = New System.Windows.Forms.RadioButton
		Me.Label1 = New System.Windows.Forms.Label
		Me.rbtnCustomFunction = New System.Windows.Forms.RadioButton
		Me.rbtnLoggedInUserID = New System.Windows.Forms.RadioButton
		Me.rbtnTodaysDate = New System.Windows.Forms.RadioButton
		Me.rbtnNoSpecialValue = New System.Windows.Forms.RadioButton
		Me.ttpInitialValueExplanation = New InfoTip
		Me.lblTableField = New System.Windows.Forms.Label
		Me.lblTableFieldLabel = New System.Windows.Forms.Label
		Me.lblNoTableField = New System.Windows.Forms.Label
		Me.pnlInitialValues.SuspendLayout()
		CType(Me.pbxURLQueryStringHelp, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbxCustomFunctionHelp, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'gbxField
		'
		Me.gbxField.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbxField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbxField.LineText = "Field"
		Me.gbxField.Location = New System.Drawing.Point(0, 6)
		Me.gbxField.Name = "gbxField"
		Me.gbxField.Size = New System.Drawing.Size(533, 14)
		Me.gbxField.TabIndex = 0
		Me.gbxField.TabStop = False
		'
		'gbxIntialValue
		'
		Me.gbxIntialValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbxIntialValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbxIntialValue.LineText = "Set Initial Value To "
		Me.gbxIntialValue.Location = New System.Drawing.Point(2, 47)
		Me.gbxIntialValue.Name = "gbxIntialValue"
		Me.gbxIntialValue.Size = New System.Drawing.Size(531, 14)
		Me.gbxIntialValue.TabIndex = 37
		Me.gbxIntialValue.TabStop = False
		'
		'pnlInitialValues
		'
		Me.pnlInitialValues.Controls.Add(Me.pbxURLQueryStringHelp)
		Me.pnlInitialValues.Controls.Add(Me.pbxCustomFunctionHelp)
		Me.pnlInitialValues.Controls.Add(Me.Label2)
		Me.pnlInitialValues.Controls.Add(Me.rbtnTodaysDateOnly)
		Me.pnlInitialValues.Controls.Add(Me.txtSVDB)
		Me.pnlInitialValues.Controls.Add(Me.txtConstant)
		Me.pnlInitialValues.Controls.Add(Me.rbtnConstant)
		Me.pnlInitialValues.Controls.Add(Me.txtURLParam)
		Me.pnlInitialValues.Controls.Add(Me.rbtnURLParam)
		Me.pnlInitialValues.Controls.Add(Me.Label1)
		Me.pnlInitialValues.Controls.Add(Me.rbtnCustomFunction)
		Me.pnlInitialValues.Controls.Add(Me.rbtnLoggedInUserID)
		Me.pnlInitialValues.Controls.Add(Me.rbtnTodaysDate)
		Me.pnlInitialValues.Controls.Add(Me.rbtnNoSpecialValue)
		Me.pnlInitialValues.Controls.Add(Me.ttpInitialValueExplanation)
		Me.pnlInitialValues.Location = New System.Drawing.Point(12, 69)
		Me.pnlInitialValues.Name = "pnlInitialValues"
		Me.pnlInitialValues.Size = New System.Drawing.Size(498, 267)
		Me.pnlInitialValues.TabIndex = 3
		'
		'pbxURLQueryStringHelp
		'
		Me.pbxURLQueryStringHelp.Image = CType(resources.GetObject("pbxURLQueryStringHelp.Image"), System.Drawing.Image)
		Me.pbxURLQueryStringHelp.Location = New System.Drawing.Point(435, 117)
		Me.pbxURLQueryStringHelp.Name = "pbxURLQueryStringHelp"
		Me.pbxURLQueryStringHelp.Size = New System.Drawing.Size(16, 16)
		Me.pbxURLQueryStringHelp.TabIndex = 51
		Me.pbxURLQueryStringHelp.TabStop = False
		'
		'pbxCustomFunctionHelp
		'
		Me.pbxCustomFunctionHelp.Image = CType(resources.GetObject("pbxCustomFunctionHelp.Image"), System.Drawing.Image)
		Me.pbxCustomFunctionHelp.Location = New System.Drawing.Point(435, 140)
		Me.pbxCustomFunctionHelp.Name = "pbxCustomFunctionHelp"
		Me.pbxCustomFunctionHelp.Size = New System.Drawing.Size(16, 16)
		Me.pbxCustomFunctionHelp.TabIndex = 50
		Me.pbxCustomFunctionHelp.TabStop = False
		Me.pbxCustomFunctionHelp.Visible = False
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(120, 136)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(43, 23)
		Me.Label2.TabIndex = 12
		Me.Label2.Text = ""
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'rbtnTodaysDateOnly
		'
		Me.rbtnTodaysDateOnly.Location = New System.Drawing.Point(5, 23)
		Me.rbtnTodaysDateOnly.Name = "rbtnTodaysDateOnly"
		Me.rbtnTodaysDateOnly.Size = New System.Drawing.Size(172, 24)
		Me.rbtnTodaysDateOnly.TabIndex = 2
		Me.rbtnTodaysDateOnly.Text = "Current date"
		'
		'txtSVDB
		'
		Me.txtSVDB.Location = New System.Drawing.Point(163, 137)
		Me.txtSVDB.Name = "txtSVDB"
		Me.txtSVDB.Size = New System.Drawing.Size(339, 100)
		Me.txtSVDB.TabIndex = 10
		Me.txtSVDB.Multiline = True
		Me.txtSVDB.ScrollBars = System.Windows.Forms.ScrollBars.Both
		'
		'txtConstant
		'
		Me.txtConstant.Location = New System.Drawing.Point(163, 92)
		Me.txtConstant.Name = "txtConstant"
		Me.txtConstant.Size = New System.Drawing.Size(239, 20)
		Me.txtConstant.TabIndex = 8
		'
		'rbtnConstant
		'
		Me.rbtnConstant.Location = New System.Drawing.Point(5, 90)
		Me.rbtnConstant.Name = "rbtnConstant"
		Me.rbtnConstant.Size = New System.Drawing.Size(137, 24)
		Me.rbtnConstant.TabIndex = 5
		Me.rbtnConstant.Text = "Constant:"
		'
		'txtURLParam
		'
		Me.txtURLParam.Location = New System.Drawing.Point(163, 115)
		Me.txtURLParam.Name = "txtURLParam"
		Me.txtURLParam.Size = New System.Drawing.Size(239, 20)
		Me.txtURLParam.TabIndex = 9
		'
		'rbtnURLParam
		'
		Me.rbtnURLParam.Location = New System.Drawing.Point(5, 113)
		Me.rbtnURLParam.Name = "rbtnURLParam"
		Me.rbtnURLParam.Size = New System.Drawing.Size(126, 24)
		Me.rbtnURLParam.TabIndex = 6
		Me.rbtnURLParam.Text = "URL parameter:"
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(402, 136)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(25, 23)
		Me.Label1.TabIndex = 11
		Me.Label1.Text = ""
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'rbtnCustomFunction
		'
		Me.rbtnCustomFunction.Location = New System.Drawing.Point(5, 136)
		Me.rbtnCustomFunction.Name = "rbtnCustomFunction"
		Me.rbtnCustomFunction.Size = New System.Drawing.Size(137, 24)
		Me.rbtnCustomFunction.TabIndex = 7
		Me.rbtnCustomFunction.Text = "Formula:"
		'
		'rbtnLoggedInUserID
		'
		Me.rbtnLoggedInUserID.Location = New System.Drawing.Point(5, 67)
		Me.rbtnLoggedInUserID.Name = "rbtnLoggedInUserID"
		Me.rbtnLoggedInUserID.Size = New System.Drawing.Size(172, 24)
		Me.rbtnLoggedInUserID.TabIndex = 4
		Me.rbtnLoggedInUserID.Text = "Logged in user ID"
		'
		'rbtnTodaysDate
		'
		Me.rbtnTodaysDate.Location = New System.Drawing.Point(5, 45)
		Me.rbtnTodaysDate.Name = "rbtnTodaysDate"
		Me.rbtnTodaysDate.Size = New System.Drawing.Size(172, 24)
		Me.rbtnTodaysDate.TabIndex = 3
		Me.rbtnTodaysDate.Text = "Current date and time"
		'
		'rbtnNoSpecialValue
		'
		Me.rbtnNoSpecialValue.Location = New System.Drawing.Point(5, 2)
		Me.rbtnNoSpecialValue.Name = "rbtnNoSpecialValue"
		Me.rbtnNoSpecialValue.Size = New System.Drawing.Size(172, 24)
		Me.rbtnNoSpecialValue.TabIndex = 0
		Me.rbtnNoSpecialValue.Text = "None (no special initial value)"
		'
		'ttpInitialValueExplanation
		'
		Me.ttpInitialValueExplanation.AutomaticDelay = 500
		Me.ttpInitialValueExplanation.AutoPopDelay = 5000
		Me.ttpInitialValueExplanation.InfoText = "Optionally provide an initial value for this field:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- None: no special initialization" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Today's date: the current date" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Logged in user ID" & _
				": the UserID of the current user (requires role-based security to be configured)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Custom function: a ""single value data binding"" expression" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Constant: a constant value" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- URL parameter: the val" & _
				"ue of the given Query String parameter"
		Me.ttpInitialValueExplanation.InitialDelay = 500
		Me.ttpInitialValueExplanation.Location = New System.Drawing.Point(192, 8)
		Me.ttpInitialValueExplanation.Name = "ttpInitialValueExplanation"
		Me.ttpInitialValueExplanation.Size = New System.Drawing.Size(16, 16)
		Me.ttpInitialValueExplanation.TabIndex = 1
		'
		'lblTableField
		'
		Me.lblTableField.AutoSize = True
		Me.lblTableField.Location = New System.Drawing.Point(89, 24)
		Me.lblTableField.Name = "lblTableField"
		Me.lblTableField.Size = New System.Drawing.Size(67, 13)
		Me.lblTableField.TabIndex = 41
		Me.lblTableField.Text = "Table/Field: "
		Me.lblTableField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblTableFieldLabel
		'
		Me.lblTableFieldLabel.Location = New System.Drawing.Point(10, 24)
		Me.lblTableFieldLabel.Name = "lblTableFieldLabel"
		Me.lblTableFieldLabel.Size = New System.Drawing.Size(65, 16)
		Me.lblTableFieldLabel.TabIndex = 40
		Me.lblTableFieldLabel.Text = "Table/Field: "
		Me.lblTableFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'lblNoTableField
		'
		Me.lblNoTableField.AutoSize = True
		Me.lblNoTableField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNoTableField.Location = New System.Drawing.Point(89, 25)
		Me.lblNoTableField.Name = "lblNoTableField"
		Me.lblNoTableField.Size = New System.Drawing.Size(313, 13)
		Me.lblNoTableField.TabIndex = 42
		Me.lblNoTableField.Text = "No table or field selected; click on the Bindings tab to select one."
		Me.lblNoTableField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'InitialValueBinder
		'
		Me.Controls.Add(Me.lblTableField)
		Me.Controls.Add(Me.lblTableFieldLabel)
		Me.Controls.Add(Me.lblNoTableField)
		Me.Controls.Add(Me.pnlInitialValues)
		Me.Controls.Add(Me.gbxIntialValue)
		Me.Controls.Add(Me.gbxField)
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Name = "InitialValueBinder"
		Me.Size = New System.Drawing.Size(733, 754)
		Me.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlInitialValues.ResumeLayout(False)
		Me.pnlInitialValues.PerformLayout()
		CType(Me.pbxURLQueryStringHelp, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbxCustomFunctionHelp, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub 'InitializeComponent

End Class 'InitialValueBinder
End Namespace
