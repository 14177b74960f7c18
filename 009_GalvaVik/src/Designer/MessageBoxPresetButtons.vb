Namespace DesignerUI.PageBuilder.MessageBoxPresetButtons

    ''' <summary>Captions of the preset buttons of the page builder's overwrite message boxes.</summary>
    Friend Module PresetButtonCaptions
        Friend Const STR_Overwrite As String = "Overwrite"
        Friend Const STR_Default As String = "Default"
        Friend Const STR_Cancel As String = "Cancel"
    End Module

End Namespace
