Namespace DesignerUI
Partial Class AssemblyInfoDialog

    Private _infoEditor As Designer.AssemblyInfoEditor

    Private _BeforeDeploymentInstaller As Boolean

    ''' <summary>
    ''' Guards the one-time fill in Handle_Visible, because VisibleChanged fires on both show and
    ''' hide.
    ''' </summary>
    Private _AlreadyInitialized As Boolean = False

    ''' <summary>
    ''' Shared, so the size and location stored on FormClosed are restored by the next instance's
    ''' Load.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    Private Property BeforeDeploymentInstaller() As Boolean
        Get
            Return _BeforeDeploymentInstaller
        End Get
        Set(ByVal Value As Boolean)
            _BeforeDeploymentInstaller = Value
        End Set
    End Property

    Private Property AlreadyInitialized() As Boolean
        Get
            Return _AlreadyInitialized
        End Get
        Set(ByVal Value As Boolean)
            _AlreadyInitialized = Value
        End Set
    End Property

    Friend Sub New(ByVal beforeDeploymentInstaller As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _infoEditor = New Designer.AssemblyInfoEditor()

        Me.BeforeDeploymentInstaller = beforeDeploymentInstaller

    End Sub

#Region "Event handlers"

    ''' <summary>
    ''' Runs whenever focus leaves the dialog, so the code editor picks up any change the dialog
    ''' made to the file.
    ''' </summary>
    Private Sub AssemblyInfoDialog_Deactivate(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Deactivate
        'update property browser if file changed in dialog
        Main.MainForm.Instance.RefreshCodeEditor(False)
    End Sub

    Protected Sub Handle_Visible(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged

        ' Without this check, hiding and reshowing the form would overwrite the user's edits with
        ' the editor's stored values.
        If (Not AlreadyInitialized) Then
            InitializeSettings(BeforeDeploymentInstaller)
            AlreadyInitialized = True
        End If
    End Sub

    ' Sets all text within this dialog.
    '      
    Private Sub InitializeSettings(ByVal beforeDeploymentInstaller As Boolean)
        ' The caption and instructions are set first, and then the text boxes are filled from the
        ' editor.
        InitializeAssembleyInfromationSetup()
        InitializeDefaultValues()
    End Sub

    Private Sub InitializeDefaultValues()

        tbxVersion.Text = _infoEditor.Version
        tbxProduct.Text = _infoEditor.Product
        tbxCompany.Text = _infoEditor.Company
        tbxDescription.Text = _infoEditor.Description
        tbxCopyright.Text = _infoEditor.Copyright
        tbxTrademark.Text = _infoEditor.Trademark

        ' Lets the form's KeyDown handler see F1 before the focused text box does.
        Me.KeyPreview = True

    End Sub

    Private Sub InitializeAssembleyInfromationSetup()

        Text = "Application Assembly Information"

        ' The extension in the instructions comes from the application's code language, so the
        ' named file matches that language.
        lblInstructions.Text = "Modify your application's assembly information. " & vbCrLf & vbCrLf & "This may also be done by editing your application's AssemblyInfo." & Designer.CommonUtils.GetCodeFileExtension(Designer.ApplicationFunctions.GetApplicationCodeLanguage) & " file."

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles btnOk.Click

        Main.MainForm.Instance.objOutputArea.Clear()
        Dim isVersionNumberValid As Boolean
        Dim versionStr As String = tbxVersion.Text
        isVersionNumberValid = _infoEditor.CheckVersionNumber(versionStr)

        ' On an invalid version, the box is reset to the last stored version and DialogResult is
        ' set to None so the form stays open for correction.
        If (Not (isVersionNumberValid)) Then

            MessageBox.Show("Please enter a valid version number string, such as: 1.0.*. Valid version number format is 0-255.0-255.0-65534", "Invalid Version String", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tbxVersion.Text = _infoEditor.Version
            tbxVersion.Focus()
            Me.DialogResult = Windows.Forms.DialogResult.None

        Else

            ' The stored version is the string returned by GetValidVersionString, not the raw text
            ' box contents.
            _infoEditor.Version = _infoEditor.GetValidVersionString(versionStr)
            _infoEditor.Product = tbxProduct.Text()
            _infoEditor.Company = tbxCompany.Text()
            _infoEditor.Description = tbxDescription.Text()
            _infoEditor.Copyright = tbxCopyright.Text()
            _infoEditor.Trademark = tbxTrademark.Text()
            ' Save runs only after all six properties have been assigned, so it writes one
            ' consistent set.
            _infoEditor.Save()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) _
       Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "AssemblyInfo")
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles MyBase.KeyDown
        ' F1 with no modifier key goes through the Help button, so help works the same from the
        ' keyboard and the mouse.
        If e.KeyData = Keys.F1 AndAlso _
            Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub

#End Region

    Private Sub InitializaInfoTip()

        Me.infoTipVersion = New InfoTip
        Me.infoTipVersion.TabStop = False
        Me.infoTipVersion.AutomaticDelay = 500
        Me.infoTipVersion.AutoPopDelay = 5000
        Me.infoTipVersion.InfoText = "Version can be the following format: 0-255.0-255.0-65534 Example : 1.0.* or 255.255.65534"
        Me.infoTipVersion.InitialDelay = 500
        ' The tip sits 45 pixels past the version box's right edge. For example, a box at X=100
        ' with width 200 puts the tip at X=345, on the box's Y.
        Me.infoTipVersion.Location = New System.Drawing.Point(tbxVersion.Location.X + tbxVersion.Size.Width + 45, tbxVersion.Location.Y)
        Me.infoTipVersion.Name = "infoTipVersion"
        Me.infoTipVersion.Size = New System.Drawing.Size(16, 16)
        Me.infoTipVersion.TabIndex = 44
        Me.Controls.Add(Me.infoTipVersion)

    End Sub

    Private Sub AssemblyInfoDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub AssemblyInfoDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub
End Class 'AssemblyInfoDialog
End Namespace
