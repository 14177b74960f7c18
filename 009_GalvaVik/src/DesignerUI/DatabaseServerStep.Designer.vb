#Region "Imports statements"

Imports System.Diagnostics
Imports GalvaVik.Designer.CommonUtils
Imports TSWizards

#End Region

Namespace DesignerUI
Partial Class DatabaseServerStep
    Inherits BaseAppWizardStep

#Region " Component Designer generated code "

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (Me.components Is Nothing) Then
        Me.components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

  Friend WithEvents rbtnSample As System.Windows.Forms.RadioButton
  Friend WithEvents rbtnYour As System.Windows.Forms.RadioButton
  Friend WithEvents pnlSampleDB As System.Windows.Forms.Panel
  Friend WithEvents rbtnSoutwind As System.Windows.Forms.RadioButton
  Friend WithEvents rbtnJobapp As System.Windows.Forms.RadioButton
  Friend WithEvents rbtnSoutwindCE As System.Windows.Forms.RadioButton
  Friend WithEvents rbtnJobappCE As System.Windows.Forms.RadioButton
  Friend WithEvents databaseCETip As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents databaseCETip2 As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents userDatabaseServerSelection1 As GalvaVik.DesignerUI.DatabaseServerSelection

  <DebuggerStepThrough()> Private Sub InitializeComponent()
    rbtnSample = New System.Windows.Forms.RadioButton
    rbtnYour = New System.Windows.Forms.RadioButton
    pnlSampleDB = New System.Windows.Forms.Panel
    rbtnSoutwind = New System.Windows.Forms.RadioButton
    rbtnJobapp = New System.Windows.Forms.RadioButton
    rbtnSoutwindCE = New System.Windows.Forms.RadioButton
    rbtnJobappCE = New System.Windows.Forms.RadioButton
    pnlStepDescription.SuspendLayout()
    pnlSampleDB.SuspendLayout()
    SuspendLayout()
    '
    'pnlStepDescription
    '
    pnlStepDescription.Size = New System.Drawing.Size(728, 29)
    '
    'lblStepDescription
    '
    lblStepDescription.AutoSize = True
    lblStepDescription.Dock = System.Windows.Forms.DockStyle.Top
    lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    lblStepDescription.Size = New System.Drawing.Size(437, 25)
    lblStepDescription.Text = "Select a database for your application"
    '
    'rbtnSample
    '
    rbtnSample.AutoSize = True
    rbtnSample.Location = New System.Drawing.Point(20, 44)
    rbtnSample.Name = "rbtnSample"
    rbtnSample.Size = New System.Drawing.Size(636, 21)
    rbtnSample.TabIndex = 1
    rbtnSample.Text = "Samp&le database (Evaluate full GalvaVik Designer features, recommended for firs" & _
        "t-time users)"
    '
    'rbtnYour
    '
    rbtnYour.AutoSize = True
    rbtnYour.Location = New System.Drawing.Point(20, 116)
    rbtnYour.Name = "rbtnYour"
    rbtnYour.Size = New System.Drawing.Size(139, 21)
    rbtnYour.TabIndex = 4
    rbtnYour.Text = "Your database(s)"
    '
    'pnlSampleDB
    '
    pnlSampleDB.AutoSize = True
    pnlSampleDB.Controls.Add(rbtnSoutwind)
    pnlSampleDB.Controls.Add(rbtnJobapp)
    pnlSampleDB.Controls.Add(rbtnSoutwindCE)
    pnlSampleDB.Controls.Add(rbtnJobappCE)
    pnlSampleDB.Controls.Add(Me.databaseCETip)
    pnlSampleDB.Controls.Add(Me.databaseCETip2)
    pnlSampleDB.Location = New System.Drawing.Point(38, 64)
    pnlSampleDB.Name = "pnlSampleDB"
    pnlSampleDB.Size = New System.Drawing.Size(742, 56)
    pnlSampleDB.TabIndex = 2
    '
    'rbtnSoutwind
    '
    rbtnSoutwind.AutoSize = True
    rbtnSoutwind.Location = New System.Drawing.Point(16, 2)
    rbtnSoutwind.Name = "rbtnSoutwind"
    rbtnSoutwind.Size = New System.Drawing.Size(410, 21)
    rbtnSoutwind.TabIndex = 2
    rbtnSoutwind.Text = "South&wind order management database in Microsoft Access"
    '
    'rbtnJobapp
    '
    rbtnJobapp.AutoSize = True
    rbtnJobapp.Location = New System.Drawing.Point(16, 22)
    rbtnJobapp.Name = "rbtnJobapp"
    rbtnJobapp.Size = New System.Drawing.Size(317, 21)
    rbtnJobapp.TabIndex = 3
    rbtnJobapp.Text = "&Job Application database in Microsoft Access"
    '
    'rbtnSoutwindCE
    '
    rbtnSoutwindCE.AutoSize = True
    rbtnSoutwindCE.Location = New System.Drawing.Point(385, 2)
    rbtnSoutwindCE.Name = "rbtnSoutwindCE"
    rbtnSoutwindCE.Size = New System.Drawing.Size(354, 21)
    rbtnSoutwindCE.TabIndex = 4
    rbtnSoutwindCE.Text = "&Southwind order management database in SQL CE"
    rbtnSoutwindCE.Visible = False
    '
    'rbtnJobappCE
    '
    rbtnJobappCE.AutoSize = True
    rbtnJobappCE.Location = New System.Drawing.Point(385, 22)
    rbtnJobappCE.Name = "rbtnJobappCE"
    rbtnJobappCE.Size = New System.Drawing.Size(261, 21)
    rbtnJobappCE.TabIndex = 5
    rbtnJobappCE.Text = "J&ob Application database in SQL CE"
    rbtnJobappCE.Visible = False
    '
    'databaseCETip
    '
    Me.databaseCETip.Location = New System.Drawing.Point(721, 12)
    Me.databaseCETip.Name = "databaseCETip"
    Me.databaseCETip.Size = New System.Drawing.Size(16, 16)
    Me.databaseCETip.TabIndex = 6
    Me.databaseCETip.TabStop = False
    Me.databaseCETip.Visible = False
    '
    'databaseCETip2
    '
    Me.databaseCETip2.Location = New System.Drawing.Point(721, 32)
    Me.databaseCETip2.Name = "databaseCETip2"
    Me.databaseCETip2.Size = New System.Drawing.Size(16, 16)
    Me.databaseCETip2.TabIndex = 7
    Me.databaseCETip2.TabStop = False
    Me.databaseCETip2.Visible = False
    '
    'userDatabaseServerSelection1
    '
    Me.userDatabaseServerSelection1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.userDatabaseServerSelection1.Location = New System.Drawing.Point(0, 96)
    Me.userDatabaseServerSelection1.Name = "userDatabaseServerSelection1"
    Me.userDatabaseServerSelection1.Size = New System.Drawing.Size(776, 443)
    Me.userDatabaseServerSelection1.TabIndex = 1
    '
    'DatabaseServerStep
    '
    Me.AutoScroll = True
    Me.Controls.Add(Me.userDatabaseServerSelection1)
    Me.Controls.Add(rbtnSample)
    Me.Controls.Add(pnlSampleDB)
    Me.Controls.Add(rbtnYour)
    Me.Name = "DatabaseServerStep"
    Me.Size = New System.Drawing.Size(825, 486)
    StepDescription = "Select a database for your application"
    StepTitle = "Database Server"
    Me.Controls.SetChildIndex(rbtnYour, 0)
    Me.Controls.SetChildIndex(pnlSampleDB, 0)
    Me.Controls.SetChildIndex(rbtnSample, 0)
    Me.Controls.SetChildIndex(Me.userDatabaseServerSelection1, 0)
    Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
    pnlStepDescription.ResumeLayout(False)
    pnlStepDescription.PerformLayout()
    pnlSampleDB.ResumeLayout(False)
    pnlSampleDB.PerformLayout()
    ResumeLayout(False)
    PerformLayout()

  End Sub

End Class

End Namespace
