' Shortens an over-long label in place to a configured maximum width, keeping its start and its
' last five characters joined by a tilde.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Mail
Imports System.Net.Mail
Imports DeployLX.Licensing.v5
Imports System.Windows.Forms
Imports CSharpUtilities
Imports BaseClasses
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.BaseObjects
Imports GalvaVik.Designer.Expression
Imports GalvaVik.Designer.IDE
Imports GalvaVik.Designer.Utilities.Strings
Imports GalvaVik.Designer.Licensing
Imports System.Text.RegularExpressions.Regex
Imports GalvaVik.Designer.Cdf.Utilities.XmlSchema
Imports GalvaVik.Designer.Upgrade
Imports GalvaVik.Designer.Cdf.Utilities
Imports GalvaVik.Designer.Utilities
Imports ICSharpCode.SharpZipLib.Zip

Namespace Designer
Partial Friend Class CommonUtils


    Friend Shared Sub TruncateLabel(ByRef result As String)
        Try
            Dim MaxLabelWidth As Integer
            Dim MaxLabelWidthStr As String

            ' The width comes from the MaxNameWidth option for large devices; a non-numeric value
            ' makes Integer.Parse throw, and result is then left as passed in.
            MaxLabelWidthStr = GalvaVik.Designer.AppInfoSettings.Current.GetOptionString("MaxNameWidth", "NewPageOptions/PageCommonOptions", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            MaxLabelWidth = Integer.Parse(MaxLabelWidthStr)
            ' Raising any width of six or less to seven keeps at least one leading character.
            If MaxLabelWidth <= 6 Then
                MaxLabelWidth = 7
            End If
            If result.Length > MaxLabelWidth Then
                ' With width 10, ABCDEFGHIJKLMNO becomes ABCD~KLMNO, 10 characters long unless
                ' Trim removes spaces.
                result = result.Substring(0, MaxLabelWidth - 5 - 1).Trim() + "~" + result.Substring(result.Length - 5).Trim()
            End If
        Catch exp As Exception

        End Try

    End Sub
End Class
End Namespace
