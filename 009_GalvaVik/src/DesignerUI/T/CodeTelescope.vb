' CustomValuePanelTypes starts at 1, so EnterResource is 6 and no member has the value 0.
Namespace DesignerUI.T

    Friend Enum CustomControlType
        All
        Buttons
        DropdownLists
    End Enum

    Friend Enum CustomValuePanelTypes
        SubstitutionValuesListBox = 1
        TableFieldPanel
        ControlsPanel
        OpenFileDialog
        EnterValue
        EnterResource
    End Enum

End Namespace
