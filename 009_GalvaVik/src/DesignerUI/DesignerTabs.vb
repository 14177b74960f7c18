' Lists the primary tabs, Start through CodeTelescope, and two Shared flags that all instances
' read and write in common.
Option Strict On

Namespace DesignerUI
Friend Class DesignerTabs


#Region "Enums"

    Friend Enum PrimaryTabs
        Start
        Design
        Layout
        PageClass
        ControlClass
        CodeTelescope
    End Enum

#End Region

#Region "Member Variables"

    Friend Shared switchingTabs As Boolean
    Friend Shared tabsLoaded As Boolean

#End Region

End Class
End Namespace
