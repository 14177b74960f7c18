Namespace DesignerUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldFilterStyleBinder
    Inherits GalvaVik.DesignerUI.TagBinderBase

    ' UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbxUI As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents lblDisplayStyle As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbtnDropDownList As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSelector As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTextBox As System.Windows.Forms.RadioButton
    Friend WithEvents pnlPopulateFilter As System.Windows.Forms.Panel
    Friend WithEvents txtTextBoxColumns As IntegerTextBox
    Friend WithEvents lblTextBoxWidth As System.Windows.Forms.Label
    Friend WithEvents rbtnAllPossibleValues As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCurrentlyUsedValues As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnListBox As System.Windows.Forms.RadioButton
    Friend WithEvents chbMultipleSelection As System.Windows.Forms.CheckBox
    Friend WithEvents lblListBoxRows As System.Windows.Forms.Label
    Friend WithEvents txtRowsColumns As IntegerTextBox
    Friend WithEvents lblPopulateText As System.Windows.Forms.Label
    Friend WithEvents pbxPopulateFilterHelp As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldFilterStyleBinder))
        Me.gbxUI = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.lblDisplayStyle = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtRowsColumns = New IntegerTextBox
        Me.lblListBoxRows = New System.Windows.Forms.Label
        Me.chbMultipleSelection = New System.Windows.Forms.CheckBox
        Me.rbtnListBox = New System.Windows.Forms.RadioButton
        Me.pbxPopulateFilterHelp = New System.Windows.Forms.PictureBox
        Me.txtTextBoxColumns = New IntegerTextBox
        Me.lblTextBoxWidth = New System.Windows.Forms.Label
        Me.rbtnTextBox = New System.Windows.Forms.RadioButton
        Me.rbtnDropDownList = New System.Windows.Forms.RadioButton
        Me.rbtnSelector = New System.Windows.Forms.RadioButton
        Me.pnlPopulateFilter = New System.Windows.Forms.Panel
        Me.rbtnCurrentlyUsedValues = New System.Windows.Forms.RadioButton
        Me.rbtnAllPossibleValues = New System.Windows.Forms.RadioButton
        Me.lblPopulateText = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        CType(Me.pbxPopulateFilterHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPopulateFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.LineText = "Display Properties"
        Me.gbxUI.Location = New System.Drawing.Point(-3, 10)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(708, 14)
        Me.gbxUI.TabIndex = 8
        Me.gbxUI.TabStop = False
        '
        'lblDisplayStyle
        '
        Me.lblDisplayStyle.AutoSize = True
        Me.lblDisplayStyle.Location = New System.Drawing.Point(20, 40)
        Me.lblDisplayStyle.Name = "lblDisplayStyle"
        Me.lblDisplayStyle.Size = New System.Drawing.Size(68, 13)
        Me.lblDisplayStyle.TabIndex = 23
        Me.lblDisplayStyle.Text = "&Display style:"
        Me.lblDisplayStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.txtRowsColumns)
        Me.Panel1.Controls.Add(Me.lblListBoxRows)
        Me.Panel1.Controls.Add(Me.chbMultipleSelection)
        Me.Panel1.Controls.Add(Me.rbtnListBox)
        Me.Panel1.Controls.Add(Me.pbxPopulateFilterHelp)
        Me.Panel1.Controls.Add(Me.txtTextBoxColumns)
        Me.Panel1.Controls.Add(Me.lblTextBoxWidth)
        Me.Panel1.Controls.Add(Me.rbtnTextBox)
        Me.Panel1.Controls.Add(Me.rbtnDropDownList)
        Me.Panel1.Controls.Add(Me.rbtnSelector)
        Me.Panel1.Location = New System.Drawing.Point(146, 34)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(551, 170)
        Me.Panel1.TabIndex = 0
        '
        'txtRowsColumns
        '
        Me.txtRowsColumns.Location = New System.Drawing.Point(85, 83)
        Me.txtRowsColumns.Name = "txtRowsColumns"
        Me.txtRowsColumns.Size = New System.Drawing.Size(40, 20)
        Me.txtRowsColumns.TabIndex = 52
        '
        'lblListBoxRows
        '
        Me.lblListBoxRows.AutoSize = True
        Me.lblListBoxRows.Location = New System.Drawing.Point(29, 86)
        Me.lblListBoxRows.Name = "lblListBoxRows"
        Me.lblListBoxRows.Size = New System.Drawing.Size(37, 13)
        Me.lblListBoxRows.TabIndex = 51
        Me.lblListBoxRows.Text = "Rows:"
        Me.lblListBoxRows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chbMultipleSelection
        '
        Me.chbMultipleSelection.AutoSize = True
        Me.chbMultipleSelection.Location = New System.Drawing.Point(32, 60)
        Me.chbMultipleSelection.Name = "chbMultipleSelection"
        Me.chbMultipleSelection.Size = New System.Drawing.Size(134, 17)
        Me.chbMultipleSelection.TabIndex = 50
        Me.chbMultipleSelection.Text = "Allow multiple selection"
        Me.chbMultipleSelection.UseVisualStyleBackColor = True
        '
        'rbtnListBox
        '
        Me.rbtnListBox.Location = New System.Drawing.Point(0, 40)
        Me.rbtnListBox.Name = "rbtnListBox"
        Me.rbtnListBox.Size = New System.Drawing.Size(104, 24)
        Me.rbtnListBox.TabIndex = 1
        Me.rbtnListBox.Text = "List box"
        '
        'pbxPopulateFilterHelp
        '
        Me.pbxPopulateFilterHelp.Image = CType(resources.GetObject("pbxPopulateFilterHelp.Image"), System.Drawing.Image)
        Me.pbxPopulateFilterHelp.Location = New System.Drawing.Point(133, 3)
        Me.pbxPopulateFilterHelp.Name = "pbxPopulateFilterHelp"
        Me.pbxPopulateFilterHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbxPopulateFilterHelp.TabIndex = 48
        Me.pbxPopulateFilterHelp.TabStop = False
        '
        'txtTextBoxColumns
        '
        Me.txtTextBoxColumns.Location = New System.Drawing.Point(85, 133)
        Me.txtTextBoxColumns.Name = "txtTextBoxColumns"
        Me.txtTextBoxColumns.Size = New System.Drawing.Size(40, 20)
        Me.txtTextBoxColumns.TabIndex = 26
        '
        'lblTextBoxWidth
        '
        Me.lblTextBoxWidth.AutoSize = True
        Me.lblTextBoxWidth.Location = New System.Drawing.Point(29, 136)
        Me.lblTextBoxWidth.Name = "lblTextBoxWidth"
        Me.lblTextBoxWidth.Size = New System.Drawing.Size(50, 13)
        Me.lblTextBoxWidth.TabIndex = 27
        Me.lblTextBoxWidth.Text = "Columns:"
        Me.lblTextBoxWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbtnTextBox
        '
        Me.rbtnTextBox.Location = New System.Drawing.Point(0, 110)
        Me.rbtnTextBox.Name = "rbtnTextBox"
        Me.rbtnTextBox.Size = New System.Drawing.Size(104, 24)
        Me.rbtnTextBox.TabIndex = 3
        Me.rbtnTextBox.Text = "Text box"
        '
        'rbtnDropDownList
        '
        Me.rbtnDropDownList.Location = New System.Drawing.Point(0, 20)
        Me.rbtnDropDownList.Name = "rbtnDropDownList"
        Me.rbtnDropDownList.Size = New System.Drawing.Size(104, 24)
        Me.rbtnDropDownList.TabIndex = 0
        Me.rbtnDropDownList.Text = "Dropdown list"
        '
        'rbtnSelector
        '
        Me.rbtnSelector.Location = New System.Drawing.Point(0, 0)
        Me.rbtnSelector.Name = "rbtnSelector"
        Me.rbtnSelector.Size = New System.Drawing.Size(104, 24)
        Me.rbtnSelector.TabIndex = 0
        Me.rbtnSelector.Text = "Quick Selector"
        '
        'pnlPopulateFilter
        '
        Me.pnlPopulateFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPopulateFilter.Controls.Add(Me.rbtnCurrentlyUsedValues)
        Me.pnlPopulateFilter.Controls.Add(Me.rbtnAllPossibleValues)
        Me.pnlPopulateFilter.Location = New System.Drawing.Point(146, 210)
        Me.pnlPopulateFilter.Name = "pnlPopulateFilter"
        Me.pnlPopulateFilter.Size = New System.Drawing.Size(551, 125)
        Me.pnlPopulateFilter.TabIndex = 2
        '
        'rbtnCurrentlyUsedValues
        '
        Me.rbtnCurrentlyUsedValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnCurrentlyUsedValues.Location = New System.Drawing.Point(-1, 33)
        Me.rbtnCurrentlyUsedValues.Name = "rbtnCurrentlyUsedValues"
        Me.rbtnCurrentlyUsedValues.Size = New System.Drawing.Size(519, 38)
        Me.rbtnCurrentlyUsedValues.TabIndex = 1
        Me.rbtnCurrentlyUsedValues.Text = "Only values contained in result set (usually slower)"
        '
        'rbtnAllPossibleValues
        '
        Me.rbtnAllPossibleValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnAllPossibleValues.Location = New System.Drawing.Point(0, 0)
        Me.rbtnAllPossibleValues.Name = "rbtnAllPossibleValues"
        Me.rbtnAllPossibleValues.Size = New System.Drawing.Size(518, 38)
        Me.rbtnAllPossibleValues.TabIndex = 0
        Me.rbtnAllPossibleValues.Text = "All possible values (usually faster)"
        '
        'lblPopulateText
        '
        Me.lblPopulateText.AutoSize = True
        Me.lblPopulateText.Location = New System.Drawing.Point(20, 223)
        Me.lblPopulateText.Name = "lblPopulateText"
        Me.lblPopulateText.Size = New System.Drawing.Size(96, 13)
        Me.lblPopulateText.TabIndex = 2
        Me.lblPopulateText.Text = "Populate filter with:"
        '
        'FieldFilterStyleBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.lblPopulateText)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblDisplayStyle)
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.pnlPopulateFilter)
        Me.Name = "FieldFilterStyleBinder"
        Me.Size = New System.Drawing.Size(700, 393)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pbxPopulateFilterHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPopulateFilter.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
