Namespace DesignerUI
    Partial Class FieldLabelBinder
        Inherits TagBinderBase

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub
        Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
        Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
        Friend WithEvents gbxField As GalvaVik.DesignerUI.ClippedGroupBox
        Friend WithEvents cmbField As System.Windows.Forms.ComboBox
        Friend WithEvents cmbTableViewQuery As System.Windows.Forms.ComboBox
        Friend WithEvents lblConsumers As System.Windows.Forms.Label
        Friend WithEvents lbxConsumers As System.Windows.Forms.ListBox
        Friend WithEvents gbxEventNotification As GalvaVik.DesignerUI.ClippedGroupBox
        Friend WithEvents chkEnableViewState As System.Windows.Forms.CheckBox
        Friend WithEvents ListBox1 As System.Windows.Forms.ListBox

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.cmbField = New System.Windows.Forms.ComboBox
            Me.cmbTableViewQuery = New System.Windows.Forms.ComboBox
            Me.lblFieldLabel = New System.Windows.Forms.Label
            Me.lblTableViewQueryLabel = New System.Windows.Forms.Label
            Me.gbxField = New GalvaVik.DesignerUI.ClippedGroupBox
            Me.lblConsumers = New System.Windows.Forms.Label
            Me.lbxConsumers = New System.Windows.Forms.ListBox
            Me.gbxEventNotification = New GalvaVik.DesignerUI.ClippedGroupBox
            Me.chkEnableViewState = New System.Windows.Forms.CheckBox
            Me.ListBox1 = New System.Windows.Forms.ListBox
            Me.SuspendLayout()
            '
            'cmbField
            '
            Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbField.Location = New System.Drawing.Point(150, 52)
            Me.cmbField.MaxDropDownItems = 22
            Me.cmbField.Name = "cmbField"
            Me.cmbField.Size = New System.Drawing.Size(320, 21)
            Me.cmbField.TabIndex = 1
            '
            'cmbTableViewQuery
            '
            Me.cmbTableViewQuery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbTableViewQuery.Location = New System.Drawing.Point(150, 25)
            Me.cmbTableViewQuery.MaxDropDownItems = 22
            Me.cmbTableViewQuery.Name = "cmbTableViewQuery"
            Me.cmbTableViewQuery.Size = New System.Drawing.Size(320, 21)
            Me.cmbTableViewQuery.TabIndex = 0
            '
            'lblFieldLabel
            '
            Me.lblFieldLabel.AutoSize = True
            Me.lblFieldLabel.Location = New System.Drawing.Point(8, 54)
            Me.lblFieldLabel.Name = "lblFieldLabel"
            Me.lblFieldLabel.Size = New System.Drawing.Size(32, 16)
            Me.lblFieldLabel.TabIndex = 13
            Me.lblFieldLabel.Text = "&Field:"
            '
            'lblTableViewQueryLabel
            '
            Me.lblTableViewQueryLabel.AutoSize = True
            Me.lblTableViewQueryLabel.Location = New System.Drawing.Point(8, 27)
            Me.lblTableViewQueryLabel.Name = "lblTableViewQueryLabel"
            Me.lblTableViewQueryLabel.Size = New System.Drawing.Size(112, 16)
            Me.lblTableViewQueryLabel.TabIndex = 12
            Me.lblTableViewQueryLabel.Text = "&Table, view, or query:"
            '
            'gbxField
            '
            Me.gbxField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxField.LineText = "Field"
            Me.gbxField.Location = New System.Drawing.Point(0, 8)
            Me.gbxField.Name = "gbxField"
            Me.gbxField.Size = New System.Drawing.Size(478, 14)
            Me.gbxField.TabIndex = 16
            Me.gbxField.TabStop = False
            '
            'lblConsumers
            '
            Me.lblConsumers.AutoSize = True
            Me.lblConsumers.Location = New System.Drawing.Point(7, 125)
            Me.lblConsumers.Name = "lblConsumers"
            Me.lblConsumers.Size = New System.Drawing.Size(107, 16)
            Me.lblConsumers.TabIndex = 17
            Me.lblConsumers.Text = "&Table control to sort:"
            Me.lblConsumers.Visible = False
            '
            'lbxConsumers
            '
            Me.lbxConsumers.Location = New System.Drawing.Point(150, 122)
            Me.lbxConsumers.Name = "lbxConsumers"
            Me.lbxConsumers.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
            Me.lbxConsumers.Size = New System.Drawing.Size(322, 69)
            Me.lbxConsumers.TabIndex = 24
            Me.lbxConsumers.Visible = False
            '
            'gbxEventNotification
            '
            Me.gbxEventNotification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxEventNotification.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxEventNotification.LineText = "Event Notification"
            Me.gbxEventNotification.Location = New System.Drawing.Point(0, 104)
            Me.gbxEventNotification.Name = "gbxEventNotification"
            Me.gbxEventNotification.Size = New System.Drawing.Size(478, 14)
            Me.gbxEventNotification.TabIndex = 25
            Me.gbxEventNotification.TabStop = False
            '
            'chkEnableViewState
            '
            Me.chkEnableViewState.Location = New System.Drawing.Point(150, 79)
            Me.chkEnableViewState.Name = "chkEnableViewState"
            Me.chkEnableViewState.Size = New System.Drawing.Size(320, 21)
            Me.chkEnableViewState.TabIndex = 40
            Me.chkEnableViewState.Text = "Enable View State"
            '
            'ListBox1
            '
            Me.ListBox1.Location = New System.Drawing.Point(150, 120)
            Me.ListBox1.Name = "ListBox1"
            Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
            Me.ListBox1.Size = New System.Drawing.Size(322, 69)
            Me.ListBox1.TabIndex = 24
            Me.ListBox1.Visible = False
            '
            'FieldLabelBinder
            '
            Me.Controls.Add(Me.chkEnableViewState)
            Me.Controls.Add(Me.gbxEventNotification)
            Me.Controls.Add(Me.lbxConsumers)
            Me.Controls.Add(Me.lblConsumers)
            Me.Controls.Add(Me.gbxField)
            Me.Controls.Add(Me.cmbField)
            Me.Controls.Add(Me.cmbTableViewQuery)
            Me.Controls.Add(Me.lblFieldLabel)
            Me.Controls.Add(Me.lblTableViewQueryLabel)
            Me.Controls.Add(Me.ListBox1)
            Me.Name = "FieldLabelBinder"
            Me.Size = New System.Drawing.Size(478, 197)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
