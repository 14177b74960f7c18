Friend Class PictureTipForm
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    ''' <summary>
    ''' img must not be Nothing, because its size sets the form size.
    ''' </summary>
    Friend Sub New(ByVal img As Image, ByVal loc As Point)
        Me.New()
        pbxPictureBox1.Image = img
        Me.Size = img.Size
        ' Centres the form on loc. For example, loc (100, 50) with a 40x20 image gives (80, 40).
        Me.Location = New Point(CInt(loc.X - Me.Width / 2), CInt(loc.Y - Me.Height / 2))
    End Sub

    Private Sub pbxPictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxPictureBox1.Click
        ' A form shown with ShowDialog is only hidden when closed, so it is disposed here
        ' explicitly.
        Close()
        Dispose()
    End Sub
End Class
