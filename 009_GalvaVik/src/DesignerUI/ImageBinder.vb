' Loads an Image tag's image URL into the dialog, shows the URL instructions and checks the edited
' URL before saving it. The constructor fills the text box from the stored passthrough value.
' SaveBindings calls ImageURLIsValid and writes the URL and base bindings only if the check
' passes. URLs with a recognised scheme are accepted as they are; any other URL is resolved
' against the layout file's path and must fall inside the application directory.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.ComponentDefinition
Imports BaseClasses.Utils

Namespace DesignerUI
Friend Class ImageBinder
    Inherits TagBinderBase

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The &lt;br&gt; markers become line breaks when the constructor copies this into the
    ''' instructions label.
    ''' </summary>
    Friend Shared ImageTooltipText As String = _
"" & _
" Correct URLs<br><br>" & _
"        MyImage.gif<br><br>" & _
"        ../MyImage.gif<br><br>" & _
"        http://www.mysite.example/MyImage.gif<br><br>" & _
"        File://C:\MyApp\MyImage.gif<br><br>" & _
"<br>" & _
" Incorrect URLs<br><br>" & _
"        http://www.mysite.example\MyImage.gif<br><br>" & _
"        ..\MyImage.gif"


    Friend Sub New(ByVal node As DesignerUI.BinderTreeNode, ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, "Image")
        'The InitializeComponent() call is required for Windows Forms designer support.
        InitializeComponent()

        txtImageUrl.Text = GetPassthrough("ImageURL")

        lblImageInstructions.Text = ImageTooltipText.Replace("<br>", vbCrLf)

    End Sub

    ''' <summary>
    ''' Has two ways to fail: if a relative URL cannot be resolved, it shows its own message box and
    ''' leaves errorText unset; if the resolved file is outside the application, it fills errorText
    ''' for the caller to show.
    ''' </summary>
    Friend Shared Function ImageURLIsValid(ByVal imageURL As String, _
                                           ByRef errorText As String) As Boolean

        Dim fi As IO.FileInfo = Nothing
        Dim bAbsoluteURL As Boolean
        If Not StringUtils.InvariantLCase(imageURL).StartsWith("http://") AndAlso _
           Not StringUtils.InvariantLCase(imageURL).StartsWith("https://") AndAlso _
           Not StringUtils.InvariantLCase(imageURL).StartsWith("ftp://") AndAlso _
           Not StringUtils.InvariantLCase(imageURL).StartsWith("file://") Then

            bAbsoluteURL = False
            Dim layoutFilePath As String = BindingWizard.Instance.FullLayoutPath

            ' See whether the checked-file is within the app.
            Dim computed As String
            Try
                computed = FileUtils.GetFullPathFromRelativePath(layoutFilePath, imageURL)
                fi = New IO.FileInfo(computed)
            Catch ex As Exception
                MessageBox.Show( _
                    """" & imageURL & _
                     """ is an invalid URL. URLs must either begin with ""http://"", ""https://"", ""ftp://"", or ""file://"", or be a valid page-relative file reference.", _
                     "Invalid Image URL", MessageBoxButtons.OK)
                Return False
            End Try
        Else
            bAbsoluteURL = True
        End If

        If Not bAbsoluteURL Then
            ' The trailing separator stops a sibling folder from passing the prefix test: "C:\App"
            ' would match "C:\AppOld\a.gif", but "C:\App\" does not.
            Dim appDir As String = SharedUtils.GetApplicationDirectory()
            If Not appDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                appDir = appDir & System.IO.Path.DirectorySeparatorChar.ToString()
            End If

            ' Main source files are always located under the application directory.
            If Not StringUtils.InvariantLCase(fi.FullName). _
                StartsWith(StringUtils.InvariantLCase(appDir)) Then

                errorText = "The selected image file, " & _
                    fi.FullName & ", is not usable because it is a relative file reference and resides outside of the current application."
                Return False
            End If
        End If
        Return True

    End Function

    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        Dim errorText As String = ""

        ' If a bindable image property is chosen then 
        ' make sure that the selected file is a relative page 
        ' reference that is within the current project application 
        ' directory tree.
        '
        If Not ImageURLIsValid(txtImageUrl.Text, errorText) Then
            ' An empty errorText means the message was already shown inside ImageURLIsValid.
            If errorText <> "" Then
                MessageBox.Show(errorText, "Invalid Image URL", MessageBoxButtons.OK)
            End If
        Else
            ' Nothing is written when validation fails, so the base bindings are not saved either.
            SetPassthroughIgnoreCase("ImageUrl", txtImageUrl.Text, True)
            MyBase.SaveBindings(deviceSize)
        End If
    End Sub

#End Region

End Class
End Namespace
