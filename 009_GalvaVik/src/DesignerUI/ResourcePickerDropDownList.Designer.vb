Namespace DesignerUI

Partial Friend Class ResourcePickerDropDownList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents cmbResourceList As System.Windows.Forms.ComboBox
    Friend WithEvents ttpInfoTip As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents lblShowAs As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbResourceList = New System.Windows.Forms.ComboBox
        Me.ttpInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.lblShowAs = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmbResourceList
        '
        Me.cmbResourceList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbResourceList.Location = New System.Drawing.Point(0, 0)
        Me.cmbResourceList.MaxDropDownItems = 24
        Me.cmbResourceList.Name = "cmbResourceList"
        Me.cmbResourceList.Size = New System.Drawing.Size(121, 21)
        Me.cmbResourceList.TabIndex = 0
        '
        'ttpInfoTip
        '
        Me.ttpInfoTip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ttpInfoTip.AutomaticDelay = 500
        Me.ttpInfoTip.AutoPopDelay = 5000
        Me.ttpInfoTip.InfoText = ""
        Me.ttpInfoTip.InitialDelay = 500
        Me.ttpInfoTip.Location = New System.Drawing.Point(128, 3)
        Me.ttpInfoTip.Name = "ttpInfoTip"
        Me.ttpInfoTip.Size = New System.Drawing.Size(16, 16)
        Me.ttpInfoTip.TabIndex = 1
        '
        'lblShowAs
        '
        Me.lblShowAs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShowAs.AutoSize = True
        Me.lblShowAs.Location = New System.Drawing.Point(1, 23)
        Me.lblShowAs.Name = "lblShowAs"
        Me.lblShowAs.Size = New System.Drawing.Size(68, 16)
        Me.lblShowAs.TabIndex = 2
        Me.lblShowAs.Text = "Displays as: "
        '
        'ResourcePickerDropDownList
        '
        Me.Controls.Add(Me.ttpInfoTip)
        Me.Controls.Add(Me.cmbResourceList)
        Me.Controls.Add(Me.lblShowAs)
        Me.Name = "ResourcePickerDropDownList"
        Me.Size = New System.Drawing.Size(149, 49)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
