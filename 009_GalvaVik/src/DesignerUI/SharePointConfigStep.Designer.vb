Option Strict Off
Option Explicit On
Namespace DesignerUI
Partial Class SharePointConfigStep
    Inherits TSWizards.BaseStep

#Region " Windows Form Designer generated code "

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

    Friend WithEvents usrInfoTipUserName As InfoTip
    Friend WithEvents usrInfoTipPassword As InfoTip
    Friend WithEvents usrInfoTipUserID As InfoTip
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents tblDBGroup As Global.GalvaVik.Designer.SPTableDatabaseGroup
    Friend WithEvents wsSPGroup As Global.GalvaVik.Designer.SPWebServicesGroup
    Friend WithEvents rbtnWebServices As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDatabase As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UserTableStep))
        Me.errProvider = New System.Windows.Forms.ErrorProvider
        Me.tblDBGroup = New Global.GalvaVik.Designer.SPTableDatabaseGroup
        Me.wsSPGroup = New Global.GalvaVik.Designer.SPWebServicesGroup
        Me.rbtnDatabase = New System.Windows.Forms.RadioButton
        Me.rbtnWebServices = New System.Windows.Forms.RadioButton
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'wsSPGroup
        '
        Me.wsSPGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.wsSPGroup.Location = New System.Drawing.Point(10, 55)
        Me.wsSPGroup.Name = "wsSPGroup"
        Me.wsSPGroup.Size = New System.Drawing.Size(780, 224)
        Me.wsSPGroup.TabIndex = 3
        Me.wsSPGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.wsSPGroup.AutoSize = True
        Me.wsSPGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
        '
        'rbtnWebServices
        '
        Me.rbtnWebServices.Name = "rbtnWebServices"
        Me.rbtnWebServices.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtnWebServices.Text = "Retrieve sites and groups from SharePoint using web services"
        Me.rbtnWebServices.Location = New System.Drawing.Point(10, 35)
        Me.rbtnWebServices.Size = New System.Drawing.Size(450, 23)
        Me.rbtnWebServices.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Me.rbtnWebServices.Checked = True
        Me.rbtnWebServices.TabStop = True
        Me.rbtnWebServices.TabIndex = 0
        '
        'rbtnDatabase
        '
        Me.rbtnDatabase.Name = "rbtnDatabase"
        Me.rbtnDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtnDatabase.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Me.rbtnDatabase.Text = "Retrieve sites and groups using SharePoint server connection"
        Me.rbtnDatabase.Location = New System.Drawing.Point(10, 270)
        Me.rbtnDatabase.Size = New System.Drawing.Size(450, 23)
        Me.rbtnDatabase.Checked = False
        Me.rbtnDatabase.TabStop = True
        Me.rbtnDatabase.TabIndex = 1
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.AutoSize = True
        Me.pnlStepDescription.Name = "pnlStepDescription"
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Text = "Select the location of your SharePoint groups"
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        Me.errProvider.Icon = CType(resources.GetObject("errProvider.Icon"), System.Drawing.Icon)
        '
        'tblDBGroup
        '
        Me.tblDBGroup.AddSvrDlg = Nothing
        Me.tblDBGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Me.tblDBGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.tblDBGroup.Location = New System.Drawing.Point(20, 300)
        Me.tblDBGroup.Name = "tblDBGroup"
        Me.tblDBGroup.Size = New System.Drawing.Size(780, 210)
        Me.tblDBGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
        Me.tblDBGroup.AutoSize = True
        Me.tblDBGroup.TabIndex = 4
        '
        'SharePointConfigStep
        '
        Me.Name = "SharePointConfigStep"
        Me.Size = New System.Drawing.Size(800, 510)
        Me.StepDescription = "Select the location of your SharePoint groups"
        Me.StepTitle = "SharePointRoles"
        Me.Controls.Add(tblDBGroup)
        Me.Controls.Add(Me.wsSPGroup)
        Me.Controls.Add(Me.rbtnWebServices)
        Me.Controls.Add(Me.rbtnDatabase)
        Me.Controls.SetChildIndex(Me.tblDBGroup, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
