' Read-only settings for one deployment: which DeploymentTypes target it uses, a deployment
' information string, and an FTP password.
Option Explicit
Option Strict

Imports BaseClasses
Imports System.Windows.Forms

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace Designer
Public Interface IDeploymentSettings
    ReadOnly Property DeploymentType() As DeploymentTypes
    ReadOnly Property GetDeploymentInfo() As String
    ReadOnly Property FtpPassword() As String
End Interface
End Namespace
