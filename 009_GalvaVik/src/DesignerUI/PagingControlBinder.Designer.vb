Namespace DesignerUI

    Partial Class PagingControlBinder
        Inherits TagBinderBase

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

        Friend WithEvents lblPaginationType As System.Windows.Forms.Label
        Friend WithEvents gbxProperties As ClippedGroupBox
        Friend WithEvents lblPaginationButton As System.Windows.Forms.Label
        Friend WithEvents cmbPaginationType As System.Windows.Forms.ComboBox
        Friend WithEvents cmbPaginationButton As System.Windows.Forms.ComboBox
        Friend WithEvents lblPageSizeInstuctions As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.lblPaginationType = New System.Windows.Forms.Label
            Me.gbxProperties = New GalvaVik.DesignerUI.ClippedGroupBox
            Me.lblPaginationButton = New System.Windows.Forms.Label
            Me.cmbPaginationType = New System.Windows.Forms.ComboBox
            Me.cmbPaginationButton = New System.Windows.Forms.ComboBox
            Me.lblPageSizeInstuctions = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'lblPaginationType
            '
            Me.lblPaginationType.AutoSize = True
            Me.lblPaginationType.Location = New System.Drawing.Point(16, 16)
            Me.lblPaginationType.Name = "lblPaginationType"
            Me.lblPaginationType.Size = New System.Drawing.Size(89, 16)
            Me.lblPaginationType.TabIndex = 1
            Me.lblPaginationType.Text = "Pagination &Type:"
            Me.lblPaginationType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'gbxProperties
            '
            Me.gbxProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxProperties.LineText = "Properties"
            Me.gbxProperties.Location = New System.Drawing.Point(0, 0)
            Me.gbxProperties.Name = "gbxProperties"
            Me.gbxProperties.Size = New System.Drawing.Size(416, 14)
            Me.gbxProperties.TabIndex = 2
            Me.gbxProperties.TabStop = False
            '
            'lblPaginationButton
            '
            Me.lblPaginationButton.AutoSize = True
            Me.lblPaginationButton.Location = New System.Drawing.Point(16, 40)
            Me.lblPaginationButton.Name = "lblPaginationButton"
            Me.lblPaginationButton.Size = New System.Drawing.Size(97, 16)
            Me.lblPaginationButton.TabIndex = 3
            Me.lblPaginationButton.Text = "Pagination &Button:"
            Me.lblPaginationButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cmbPaginationType
            '
            Me.cmbPaginationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbPaginationType.Location = New System.Drawing.Point(152, 16)
            Me.cmbPaginationType.Name = "cmbPaginationType"
            Me.cmbPaginationType.Size = New System.Drawing.Size(121, 21)
            Me.cmbPaginationType.TabIndex = 0
            '
            'cmbPaginationButton
            '
            Me.cmbPaginationButton.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbPaginationButton.Location = New System.Drawing.Point(152, 40)
            Me.cmbPaginationButton.Name = "cmbPaginationButton"
            Me.cmbPaginationButton.Size = New System.Drawing.Size(121, 21)
            Me.cmbPaginationButton.TabIndex = 1
            '
            'lblPageSizeInstuctions
            '
            Me.lblPageSizeInstuctions.Location = New System.Drawing.Point(32, 72)
            Me.lblPageSizeInstuctions.Name = "lblPageSizeInstuctions"
            Me.lblPageSizeInstuctions.Size = New System.Drawing.Size(360, 144)
            Me.lblPageSizeInstuctions.TabIndex = 4
            Me.lblPageSizeInstuctions.Text = "<instructions>"
            '
            'PagingControlBinder
            '
            Me.Controls.Add(Me.lblPageSizeInstuctions)
            Me.Controls.Add(Me.cmbPaginationButton)
            Me.Controls.Add(Me.cmbPaginationType)
            Me.Controls.Add(Me.lblPaginationButton)
            Me.Controls.Add(Me.gbxProperties)
            Me.Controls.Add(Me.lblPaginationType)
            Me.Name = "PagingControlBinder"
            Me.Size = New System.Drawing.Size(416, 256)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
