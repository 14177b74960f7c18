Namespace DesignerUI
Partial Class SearchFilterBinder
    Inherits GalvaVik.DesignerUI.TagBinderBase

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OrderedFieldSelector1 As OrderedFieldSelector
    Friend WithEvents gbxSearchData As ClippedGroupBox
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents cbxCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents lblConsumers As System.Windows.Forms.Label
    Friend WithEvents lbxConsumers As System.Windows.Forms.ListBox
    Friend WithEvents gbxEventNotification As GalvaVik.DesignerUI.ClippedGroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OrderedFieldSelector1 = New GalvaVik.DesignerUI.OrderedFieldSelector
        Me.gbxSearchData = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.cmbOperator = New System.Windows.Forms.ComboBox
        Me.lblOperator = New System.Windows.Forms.Label
        Me.cbxCaseSensitive = New System.Windows.Forms.CheckBox
        Me.lblConsumers = New System.Windows.Forms.Label
        Me.lbxConsumers = New System.Windows.Forms.ListBox
        Me.gbxEventNotification = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.SuspendLayout()
        '
        'OrderedFieldSelector1
        '
        Me.OrderedFieldSelector1.Location = New System.Drawing.Point(2, 13)
        Me.OrderedFieldSelector1.Name = "OrderedFieldSelector1"
        Me.OrderedFieldSelector1.Size = New System.Drawing.Size(482, 200)
        Me.OrderedFieldSelector1.TabIndex = 0
        '
        'gbxSearchData
        '
        Me.gbxSearchData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxSearchData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxSearchData.LineText = "Search Data"
        Me.gbxSearchData.Location = New System.Drawing.Point(-2, 5)
        Me.gbxSearchData.Name = "gbxSearchData"
        Me.gbxSearchData.Size = New System.Drawing.Size(505, 14)
        Me.gbxSearchData.TabIndex = 0
        Me.gbxSearchData.TabStop = False
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(104, 221)
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(152, 21)
        Me.cmbOperator.TabIndex = 1
        '
        'lblOperator
        '
        Me.lblOperator.AutoSize = True
        Me.lblOperator.Location = New System.Drawing.Point(14, 224)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(52, 16)
        Me.lblOperator.TabIndex = 13
        Me.lblOperator.Text = "&Operator:"
        Me.lblOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxCaseSensitive
        '
        Me.cbxCaseSensitive.Location = New System.Drawing.Point(104, 251)
        Me.cbxCaseSensitive.Name = "cbxCaseSensitive"
        Me.cbxCaseSensitive.Size = New System.Drawing.Size(131, 20)
        Me.cbxCaseSensitive.TabIndex = 2
        Me.cbxCaseSensitive.Text = "&Case-sensitive"
        '
        'lblConsumers
        '
        Me.lblConsumers.AutoSize = True
        Me.lblConsumers.Location = New System.Drawing.Point(13, 298)
        Me.lblConsumers.Name = "lblConsumers"
        Me.lblConsumers.Size = New System.Drawing.Size(122, 16)
        Me.lblConsumers.TabIndex = 24
        Me.lblConsumers.Text = "&Table control to search:"
        Me.lblConsumers.Visible = False
        '
        'lbxConsumers
        '
        Me.lbxConsumers.Location = New System.Drawing.Point(142, 301)
        Me.lbxConsumers.Name = "lbxConsumers"
        Me.lbxConsumers.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbxConsumers.Size = New System.Drawing.Size(324, 69)
        Me.lbxConsumers.TabIndex = 25
        Me.lbxConsumers.Visible = False
        '
        'gbxEventNotification
        '
        Me.gbxEventNotification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxEventNotification.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxEventNotification.LineText = "Event Notification"
        Me.gbxEventNotification.Location = New System.Drawing.Point(-5, 272)
        Me.gbxEventNotification.Name = "gbxEventNotification"
        Me.gbxEventNotification.Size = New System.Drawing.Size(505, 14)
        Me.gbxEventNotification.TabIndex = 26
        Me.gbxEventNotification.TabStop = False
        '
        'SearchFilterBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.gbxEventNotification)
        Me.Controls.Add(Me.lbxConsumers)
        Me.Controls.Add(Me.lblConsumers)
        Me.Controls.Add(Me.cbxCaseSensitive)
        Me.Controls.Add(Me.lblOperator)
        Me.Controls.Add(Me.cmbOperator)
        Me.Controls.Add(Me.gbxSearchData)
        Me.Controls.Add(Me.OrderedFieldSelector1)
        Me.Name = "SearchFilterBinder"
        Me.Size = New System.Drawing.Size(492, 377)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
