' Declares a helper class with a shared AppInfoSettings field, an instance AppwizardOptions field,
' and a shared function that takes AppwizardOptions and creates a local AppInfoSettings instance.
Imports System.Web
Imports System.ComponentModel.Design
Imports System.Resources
Imports System.Web.UI.Design
Imports System.Drawing.Design
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Xml.Serialization
Imports System.Xml.Schema


Imports GalvaVik.Designer
Imports GalvaVik.Designer.StrUtil
Imports GalvaVik.Designer.SharedUtils
Namespace DesignerUI
Friend Class AppWizardUtils
    Friend Shared aiSettings As AppInfoSettings
    Private _appwzOptions As AppwizardOptions

    Friend Shared Function GetAppInfoSettingsFromOptions(ByVal AppwzOptions As AppwizardOptions) As AppInfoSettings
        Dim appInfoSettings As New AppInfoSettings
    End Function
End Class
End Namespace
