' Declares two panel components on the shared panel base: the unbound panel's code-in-front
' creation and tag rendering have empty bodies, so it emits nothing, while the menu component adds
' only a constructor.
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlUnboundPanelComponent
    Inherits ImlBasePanelComponent

    Public Sub New()
    End Sub

    Protected Overrides Sub CreateCodeInFront(ByVal messages As System.Collections.IList, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
    End Sub

    Friend Overrides Sub RenderTags(ByVal writer As BaseClasses.Web.AspxTextWriter)
    End Sub

  End Class


  Friend Class ImlMenuComponent
    Inherits ImlBasePanelComponent


    Public Sub New()
    End Sub


  End Class

End Namespace
