Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO
Imports BaseClasses.Utils
Imports System.Windows.Forms.Design


Namespace Designer


    ''' <summary>
    ''' TypeEditor for image path property
    ''' </summary>
    Public Class ImageURLPropertyUITypeEditor
        Inherits UITypeEditor

        ''' <summary>
        ''' Each filter is a pair of display text and patterns separated by "|". The first pair
        ''' combines all image types, and the last one allows any file.
        ''' </summary>
        Private Const IMAGE_FILTER As String = "Image Files " + "(*.JPG,*.JPEG,*.JPE,*.JFIF,*.bmp,*.gif,*.TIF,*.TIFF,*.png)|*.JPEG;*.JPG;*.JPE;*.JFIF" _
                & ";*.bmp;*.GIF;*.tif;*.tiff;*.PNG" & "|Bitmap Files (*.bmp)|*.bmp|JPEG Files (*.JPG,*.JPEG,*.JPE,*.JFIF)|*.JPEG;*.JPG;*.JPE;*.JFIF|GIF (*.GIF)|*.gif|TIFF (*.TIF,*.TIFF)|*.tif;*.tiff|PNG (*.PNG)|*.png|All files (*.*)|*.*"


        ''' <summary>
        ''' This is overridden function of UITypeEditor. This method loads file open dialog with app root path to select image file path.
        ''' </summary>
        ''' 
        ''' <param name="context">    Descriptor context </param>
        ''' <param name="provider">    Service Provider </param>
        ''' <param name="value">    File path value selected in the File open dialog </param>
        ''' <returns>    Return the file path of image. </returns>
        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            Dim message As String = ""

            Using fileDialog As New OpenFileDialog()

            fileDialog.InitialDirectory = SharedUtils.GetApplicationPath("", "", "") + "\Images"
            fileDialog.Filter = ImageURLPropertyUITypeEditor.IMAGE_FILTER
            fileDialog.FilterIndex = 0
            fileDialog.Title = "Select an image file:"

            Dim valueIsValid As Boolean = False
            Dim result As DialogResult = System.Windows.Forms.DialogResult.None

            ' The dialog reopens until an existing file is chosen or the user cancels. On cancel,
            ' the value passed in is returned unchanged.
            While ((result <> System.Windows.Forms.DialogResult.Cancel) AndAlso (Not (valueIsValid)))
                result = fileDialog.ShowDialog
                If (result <> System.Windows.Forms.DialogResult.Cancel) Then

                    If (((IsNothing(fileDialog.FileName) = False) _
                                AndAlso File.Exists(fileDialog.FileName) = True)) Then
                        valueIsValid = True
                    End If

                    If (valueIsValid = True) Then
                        Dim relativePath As String = "~/"
                        ' For example, a relative path of "Images\logo.png" becomes
                        ' "~/Images\logo.png", then "~/Images/logo.png", and finally
                        ' "../Images/logo.png".
                        relativePath = (relativePath + FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationPath("", "", ""), fileDialog.FileName))
                        ' Dropping every "..\" means a file outside the application folder still
                        ' gives a path that starts with "../", but its parent steps are lost.
                        relativePath = relativePath.Replace("..\", "")
                        value = relativePath.Replace("\", "/").Replace("~/", "../")
                    Else
                        MessageBox.Show(message, "Invalid Redirect URL:", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    End If
                End If
            End While
            End Using

            Return value
        End Function
        ''' <summary>
        ''' Overrides method to get the editor style
        ''' </summary>
        ''' 
        ''' <param name="context">    Descriptor context </param>
        ''' <returns>Returns the editor style type.
        ''' </returns>
        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            ' Modal makes the property grid show an ellipsis button that calls EditValue.
            Return UITypeEditorEditStyle.Modal
        End Function
    End Class ' class ImageURLPropertyUITypeEditor
End Namespace
