' Both menu actions open the application wizard in edit mode at its "Step2" page and differ only
' in the final Boolean argument passed to StartAppWizard.
Imports GalvaVik.DesignerUI.Main
Namespace DesignerUI
Class ProjectMenuHandler

    Friend Shared Sub NewDatabaseConnection()
        MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step2", True)
    End Sub
    Friend Shared Sub ChangeDatabaseConnection()
        MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step2", False)
    End Sub
End Class
End Namespace
