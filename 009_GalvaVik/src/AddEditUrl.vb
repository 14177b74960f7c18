Option Explicit On
Option Strict On

Imports GalvaVik.Designer

''' <summary>
''' AddEditUrl and its code-behind form allow a user to edit a list of SharePoint site URLs.
''' </summary>
Partial Friend Class AddEditUrl
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Doing nothing here is fine, because the button's DialogResult of Cancel closes the form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Validate that the URLs are of the form "http://"
        Dim errString As String = ValidateUrl(tbxUrls.Text)
        ' tbxUrls.Text was passed ByRef, so on success it already holds the cleaned list stored
        ' below.
        If errString <> "" Then
            MessageBox.Show(errString, "Invalid URL", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Don't return control to our parent.
            Me.DialogResult = DialogResult.None
        Else
            ' Set our newly-entered or edited URL as accessible via
            ' UrlToEdit().  This lets the SPWebServicesGroup, or whoever created us, get our
            ' result.  We need to do it before returning control to our parent.
            SPWebServicesGroup.UrlToEdit = tbxUrls.Text
        End If
    End Sub

    Private Function ValidateUrl(ByRef url As String) As String
        Dim errString As String
        errString = ""

        Dim newText As String
        newText = ""

        If url Is Nothing OrElse url.Trim() = "" Then
            errString = "No URL was provided.  Please enter a valid URL."
        Else
            ' Parse the URL according to newlines.
            Dim delimiter As String() = New String() {vbCr, vbLf}
            ' Splitting on CR and LF separately and dropping empties removes blank lines, so "a"
            ' CR LF CR LF "b" gives two lines. Lines of only spaces stay and fail the check below.
            Dim lines() As String = url.Split(delimiter, StringSplitOptions.RemoveEmptyEntries)

            ' If the user editing a particular URL attempts to submit multiple lines, flag an error.
            If lines.Length > 1 AndAlso SPWebServicesGroup.UrlToEdit <> "" Then
                errString = "Only one URL is allowed when editing."
                Return errString
            End If

            ' Run through the text the user entered.
            Dim i As Integer = 0
            For Each line As String In lines
                ' Match the line with what we require.
                If Not line.Trim().ToLowerInvariant.Replace("\", "/").StartsWith("http://", StringComparison.Ordinal) Then
                    errString = "An invalid URL was entered.  URLs must start with 'http://'."
                    Return errString
                End If

                ' Make sure that we always have the right delimiter in the output string
                ' so that parsing can continue unimpeded.
                If i > 0 Then
                    ' Lines are joined with CR alone, whatever breaks were typed.
                    newText = newText + vbCr
                End If
                i = i + 1

                newText = newText + line.Trim()
            Next
        End If

        ' Hand the cleaned-up URL text back to the caller.
        url = newText
        Return errString
    End Function

    Public Sub New()
        ' Constructor
        InitializeComponent()

        ' UrlToEdit must be set or cleared before construction, because it picks edit or add mode
        ' here and in ValidateUrl.
        If SPWebServicesGroup.UrlToEdit <> "" Then
            tbxUrls.Text = SPWebServicesGroup.UrlToEdit
            Me.Name = "Edit the SharePoint site URL"
            Me.Text = "Edit the SharePoint site URL"
        Else
            tbxUrls.Text = ""
            Me.Name = "Add a SharePoint site URL"
            Me.Text = "Add a SharePoint site URL"
        End If
    End Sub
End Class
