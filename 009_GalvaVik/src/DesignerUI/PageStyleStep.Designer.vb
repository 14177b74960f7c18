Imports ComponentFactory.Krypton.Toolkit

Namespace DesignerUI
Partial Class PageStyleStep
    Inherits BaseAppWizardStep

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lbModernStyles As System.Windows.Forms.ListBox
    Friend WithEvents lbModernGridStyles As System.Windows.Forms.ListBox
    Friend WithEvents lbClassicStyles As System.Windows.Forms.ListBox
    Friend WithEvents TabControl1 As ComponentFactory.Krypton.Navigator.KryptonNavigator
    Friend WithEvents pageModern As ComponentFactory.Krypton.Navigator.KryptonPage
    Friend WithEvents pageModernGrid As ComponentFactory.Krypton.Navigator.KryptonPage
    Friend WithEvents pageClassic As ComponentFactory.Krypton.Navigator.KryptonPage

    Friend WithEvents pnlFamilies As System.Windows.Forms.Panel
    Friend WithEvents lblStepDescription1 As System.Windows.Forms.Label
    Friend WithEvents lblStylesDescription As System.Windows.Forms.Label
    Friend WithEvents imgPage As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageStyleStep))
        Me.pnlFamilies = New System.Windows.Forms.Panel()
        Me.lblStepDescription1 = New System.Windows.Forms.Label()
        Me.lblStylesDescription = New System.Windows.Forms.Label()
        Me.imgPage = New System.Windows.Forms.PictureBox()
        Me.lbModernStyles = New System.Windows.Forms.ListBox()
        Me.lbModernGridStyles = New System.Windows.Forms.ListBox()
        Me.lbClassicStyles = New System.Windows.Forms.ListBox()
        Me.TabControl1 = New ComponentFactory.Krypton.Navigator.KryptonNavigator()
        Me.pageModern = New ComponentFactory.Krypton.Navigator.KryptonPage()
        Me.pageModernGrid = New ComponentFactory.Krypton.Navigator.KryptonPage()
        Me.pageClassic = New ComponentFactory.Krypton.Navigator.KryptonPage()
        Me.pnlStepDescription.SuspendLayout()
        Me.imgPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
        '
        'lblStepDescription1
        '
        Me.lblStepDescription1.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStepDescription1.AutoSize = True
        Me.lblStepDescription1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStepDescription1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription1.Location = New System.Drawing.Point(8, -6)
        Me.lblStepDescription1.Size = New System.Drawing.Size(247, 25)
        Me.lblStepDescription1.Text = "Select a page style for your application"
        Me.lblStepDescription1.Name = "lblStepDescription1"
        Me.lblStepDescription1.TabIndex = 0
        Me.lblStepDescription1.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'lblStylesDescription
        '
        Me.lblStylesDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStylesDescription.AutoSize = False
        Me.lblStylesDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStylesDescription.Location = New System.Drawing.Point(400, 0)
        Me.lblStylesDescription.Name = "lblStylesDescription"
        Me.lblStylesDescription.Size = New System.Drawing.Size(656, 14)
        Me.lblStylesDescription.Text = "Color Scheme"
        '
        'pnlFamilies
        '
        Me.pnlFamilies.AutoScroll = True
        Me.pnlFamilies.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlFamilies.Location = New System.Drawing.Point(0, 9)
        Me.pnlFamilies.Name = "pnlFamilies"
        Me.pnlFamilies.Size = New System.Drawing.Size(149, 494)
        Me.pnlFamilies.TabIndex = 2
        Me.pnlFamilies.TabStop = True
        '
        'lbModernStyles
        '
        Me.lbModernStyles.Location = New System.Drawing.Point(5, 31)
        Me.lbModernStyles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbModernStyles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbModernStyles.Name = "lbModernStyles"
        Me.lbModernStyles.Size = New System.Drawing.Size(130, 200)
        Me.lbModernStyles.TabIndex = 7
        Me.lbModernStyles.Sorted = True
        Me.lbModernStyles.Margin = New System.Windows.Forms.Padding(10)
        Me.lbModernStyles.Font = New Font(Me.lbClassicStyles.Font, FontStyle.Regular)
        '
        'lbModernGridStyles
        '
        Me.lbModernGridStyles.Location = New System.Drawing.Point(5, 31)
        Me.lbModernGridStyles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbModernGridStyles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbModernGridStyles.Name = "lbModernGridStyles"
        Me.lbModernGridStyles.Size = New System.Drawing.Size(130, 200)
        Me.lbModernGridStyles.TabIndex = 7
        Me.lbModernGridStyles.Sorted = True
        Me.lbModernGridStyles.Margin = New System.Windows.Forms.Padding(5)
        Me.lbModernGridStyles.Font = New Font(Me.lbClassicStyles.Font, FontStyle.Regular)
        '
        'lbClassicStyles
        '
        Me.lbClassicStyles.Location = New System.Drawing.Point(5, 31)
        Me.lbClassicStyles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbClassicStyles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbClassicStyles.Name = "lbClassicStyles"
        Me.lbClassicStyles.Size = New System.Drawing.Size(130, 200)
        Me.lbClassicStyles.TabIndex = 7
        Me.lbClassicStyles.Sorted = True
        Me.lbClassicStyles.Margin = New System.Windows.Forms.Padding(5)
        Me.lbClassicStyles.Font = New Font(Me.lbClassicStyles.Font, FontStyle.Regular)
        '
        'imgPage
        '
        Me.imgPage.BackColor = System.Drawing.SystemColors.Control
        Me.imgPage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.imgPage.Dock = System.Windows.Forms.DockStyle.None
        Me.imgPage.Location = New System.Drawing.Point(150, 35)
        Me.imgPage.Name = "imgPage"
        Me.imgPage.Size = New System.Drawing.Size(883, 414)
        Me.imgPage.TabIndex = 8
        Me.imgPage.TabStop = False
        '
        'pageModern
        '
        Me.pageModern.Name = "pageModern"
        '
        'pageModernGrid
        '
        Me.pageModernGrid.Name = "pageModernGrid"
        '
        'pageClassic
        '
        Me.pageClassic.Name = "pageClassic"
        '
        'pageModern
        '
        Me.pageModern.Text = "Modern"
        '
        'pageModernGrid
        '
        Me.pageModernGrid.Text = "Modern Grid"
        '
        'pageClassic
        '
        Me.pageClassic.Text = "Classic"
        '
        'TabControl1
        '
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.None
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.TabIndex = 9
        Me.TabControl1.NavigatorMode = CType(11, ComponentFactory.Krypton.Navigator.NavigatorMode)
        Me.TabControl1.AllowPageDrag = False
        Me.TabControl1.AllowTabFocus = True
        Me.TabControl1.StateNormal.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.TabControl1.Font.FontFamily, Me.TabControl1.Font.Size + 1, System.Drawing.FontStyle.Regular)
        Me.TabControl1.StateSelected.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.TabControl1.Font.FontFamily, Me.TabControl1.Font.Size + 1, System.Drawing.FontStyle.Bold)

        Me.TabControl1.StateTracking.Tab.Content.ShortText.Font = New System.Drawing.Font(Me.TabControl1.Font.FontFamily, Me.TabControl1.Font.Size + 1, System.Drawing.FontStyle.Regular)

        Me.TabControl1.Bar.BarOrientation = VisualOrientation.Top
        Me.TabControl1.Bar.ItemOrientation = ButtonOrientation.FixedTop
        Me.TabControl1.Bar.ItemSizing = ComponentFactory.Krypton.Navigator.BarItemSizing.SameHeight
        Me.TabControl1.Bar.TabStyle = TabStyle.HighProfile
        Me.TabControl1.Bar.TabBorderStyle = TabBorderStyle.RoundedOutsizeMedium

        Dim palette As KryptonPalette = New KryptonPalette()
        Me.TabControl1.PaletteMode = CType(9, ComponentFactory.Krypton.Toolkit.PaletteMode)
        palette.AllowFormChrome = ComponentFactory.Krypton.Toolkit.InheritBool.False
        palette.BasePaletteMode = CType(1, ComponentFactory.Krypton.Toolkit.PaletteMode)
        palette.TabStyles.TabCommon.StateNormal.Back.Color1 = System.Drawing.Color.Khaki
        palette.TabStyles.TabCommon.StateNormal.Back.Color2 = System.Drawing.Color.Khaki

        Me.TabControl1.Palette = palette

        Me.TabControl1.Button.CloseButtonAction = ComponentFactory.Krypton.Navigator.CloseButtonAction.None
        Me.TabControl1.Button.CloseButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide
        Me.TabControl1.Button.ContextButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide

        Me.TabControl1.Button.ContextButtonAction = ComponentFactory.Krypton.Navigator.ContextButtonAction.SelectPage
        Me.TabControl1.Button.ButtonDisplayLogic = ComponentFactory.Krypton.Navigator.ButtonDisplayLogic.Context
        Me.TabControl1.Button.NextButtonAction = ComponentFactory.Krypton.Navigator.DirectionButtonAction.MoveBar
        Me.TabControl1.Button.PreviousButtonAction = ComponentFactory.Krypton.Navigator.DirectionButtonAction.MoveBar

        Me.TabControl1.Font = New System.Drawing.Font(Me.TabControl1.Font, System.Drawing.FontStyle.Bold)

        Me.pageModern.Controls.Add(Me.lbModernStyles)
        Me.pageModernGrid.Controls.Add(Me.lbModernGridStyles)
        Me.pageClassic.Controls.Add(Me.lbClassicStyles)
        Me.TabControl1.Pages.Add(Me.pageModern)
        Me.TabControl1.Pages.Add(Me.pageModernGrid)
        Me.TabControl1.Pages.Add(Me.pageClassic)

        Me.pnlFamilies.Controls.Add(Me.TabControl1)

        '
        'PageStyleStep
        '
        Me.Controls.Add(Me.lblStepDescription1)
        Me.Controls.Add(Me.imgPage)
        Me.Controls.Add(Me.pnlFamilies)
        Me.Name = "PageStyleStep"
        Me.Size = New System.Drawing.Size(656, 472)
        Me.StepDescription = "Select a page style for your application"
        Me.StepTitle = "Page Style"
        Me.Controls.SetChildIndex(Me.lblStepDescription1, 0)
        Me.Controls.SetChildIndex(Me.pnlFamilies, 0)
        Me.Controls.SetChildIndex(Me.imgPage, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.imgPage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
