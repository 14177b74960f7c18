Namespace DesignerUI

    Partial Friend Class LaunchVideoDialog
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        'Form overrides dispose to clean up the component list.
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

        Friend WithEvents pbxSnapshot As System.Windows.Forms.PictureBox
        Friend WithEvents pbxDanaMorrow As System.Windows.Forms.PictureBox
        Friend WithEvents lblGetStarted As System.Windows.Forms.Label
        Friend WithEvents btnOK As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents btnCancel As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents lblWelcome As System.Windows.Forms.Label
        Friend WithEvents lblDanaKMorrow As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LaunchVideoDialog))
            Me.pbxSnapshot = New System.Windows.Forms.PictureBox
            Me.pbxDanaMorrow = New System.Windows.Forms.PictureBox
            Me.lblGetStarted = New System.Windows.Forms.Label
            Me.btnOK = New Genghis.Windows.Forms.ThemedButton
            Me.btnCancel = New Genghis.Windows.Forms.ThemedButton
            Me.lblWelcome = New System.Windows.Forms.Label
            Me.lblDanaKMorrow = New System.Windows.Forms.Label
            CType(Me.pbxSnapshot, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.pbxDanaMorrow, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'pbxSnapshot
            '
            Me.pbxSnapshot.Image = CType(resources.GetObject("pbxSnapshot.Image"), System.Drawing.Image)
            Me.pbxSnapshot.Location = New System.Drawing.Point(149, 14)
            Me.pbxSnapshot.Name = "pbxSnapshot"
            Me.pbxSnapshot.Size = New System.Drawing.Size(258, 160)
            Me.pbxSnapshot.TabIndex = 0
            Me.pbxSnapshot.TabStop = False
            '
            'pbxDanaMorrow
            '
            Me.pbxDanaMorrow.Image = CType(resources.GetObject("pbxDanaMorrow.Image"), System.Drawing.Image)
            Me.pbxDanaMorrow.Location = New System.Drawing.Point(17, 16)
            Me.pbxDanaMorrow.Name = "pbxDanaMorrow"
            Me.pbxDanaMorrow.Size = New System.Drawing.Size(110, 110)
            Me.pbxDanaMorrow.TabIndex = 1
            Me.pbxDanaMorrow.TabStop = False
            '
            'lblGetStarted
            '
            Me.lblGetStarted.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblGetStarted.Location = New System.Drawing.Point(15, 192)
            Me.lblGetStarted.Name = "lblGetStarted"
            Me.lblGetStarted.Size = New System.Drawing.Size(379, 48)
            Me.lblGetStarted.TabIndex = 2
            Me.lblGetStarted.Text = "The quickest way to get started is to watch a short 5-minute video of how to buil" & _
            "d a complete Web application using GalvaVik Designer.  We highly recommend it!"
            '
            'btnOK
            '
            Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
            Me.btnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnOK.Location = New System.Drawing.Point(203, 241)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(100, 23)
            Me.btnOK.TabIndex = 3
            Me.btnOK.Text = "Play Video     "
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(310, 241)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(85, 23)
            Me.btnCancel.TabIndex = 4
            Me.btnCancel.Text = "Skip Video"
            '
            'lblWelcome
            '
            Me.lblWelcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblWelcome.Location = New System.Drawing.Point(16, 136)
            Me.lblWelcome.Name = "lblWelcome"
            Me.lblWelcome.Size = New System.Drawing.Size(100, 17)
            Me.lblWelcome.TabIndex = 5
            Me.lblWelcome.Text = "Welcome!"
            Me.lblWelcome.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'lblDanaKMorrow
            '
            Me.lblDanaKMorrow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblDanaKMorrow.Location = New System.Drawing.Point(31, 157)
            Me.lblDanaKMorrow.Name = "lblDanaKMorrow"
            Me.lblDanaKMorrow.Size = New System.Drawing.Size(77, 28)
            Me.lblDanaKMorrow.TabIndex = 6
            Me.lblDanaKMorrow.Text = "Dana K. Morrow Co-Founder"
            Me.lblDanaKMorrow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'LaunchVideoDialog
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(411, 273)
            Me.Controls.Add(Me.lblDanaKMorrow)
            Me.Controls.Add(Me.lblWelcome)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.lblGetStarted)
            Me.Controls.Add(Me.pbxDanaMorrow)
            Me.Controls.Add(Me.pbxSnapshot)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "LaunchVideoDialog"
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Getting Started"
            CType(Me.pbxSnapshot, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.pbxDanaMorrow, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
