Namespace DesignerUI.Main
Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    Friend WithEvents miView_BuildDialog As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_Output As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDatabase As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDatabase_New_DatabaseConnection As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDatabase_New_VirtualForeignKey As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDatabase_New_VirtualPrimaryKey As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ApplicationWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ApplicationOptions As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ConvertToWS As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ConvertToWAP As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ConvertToWAPSP As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_ConfigureStartPage As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_Relink As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_Relink_SearchAllSchema As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_Relink_RefreshAllSchema As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_Relink_RefreshSelectedSchema As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_RoleBasedSecurity As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_MenuWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_BatchMeisterWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miTools_EmailServerSetup As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_DatabaseFieldOrder As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_Files As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_DisplayAlphabetized As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_DisplayInDatabaseFieldOrder As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_CodeCustomizationWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_CodeTelescope As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_Tutorial As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_AdditionalExamples As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_OnlineBaseclasses As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miCustomize_LaunchVisualStudio As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_Build As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_BuildCurrentPage As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RebuildAll As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RegenerateStoredProcedures As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunUsingIIS As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunUsingDWS As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunApplication As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunCurrentPage As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunTroubleShootingWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunDebugDialog As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunTuningDialog As Genghis.Windows.Forms.CoolMenuItem
#End Region

End Class
End Namespace
