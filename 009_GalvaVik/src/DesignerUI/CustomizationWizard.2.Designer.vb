Option Strict Off
Option Explicit On 

Namespace DesignerUI
Partial Class CustomizationWizard
#Region "Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        InitializeWizard()
        KeyPreview = True

        AddHandler Me.KeyDown, AddressOf CustomizationWizard_KeyDown
        AddHandler Me.FormClosed, AddressOf CustomizationWizard_FormClosed
        AddHandler Me.Load, AddressOf CustomizationWizard_Load
        AddHandler Me.VisibleChanged, AddressOf CustomizationWizard_VisibleChanged
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not Components Is Nothing Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CustomizationWizard))
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 485)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "CustomizationWizardDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Code Customization Wizard"
    End Sub
#End Region
End Class
End Namespace
