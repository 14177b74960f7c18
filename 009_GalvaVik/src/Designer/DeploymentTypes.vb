' Lists the deployment targets a deployment can choose, numbered 0 to 6 in declaration order.
Option Explicit
Option Strict

Namespace Designer
Public Enum DeploymentTypes
    CreateDeploymentFolder
    MSIInstaller
    PublishToLocalServer
    SharePointInstaller
    PublishToCloud
    CreateAndroidApplication
    CreateiOSApplication
End Enum

End Namespace
