' Two Friend enumerations name choices for custom controls and value-entry panels.
Namespace DesignerUI.c
    Friend Enum CustomControlType
        All = 0
        Buttons = 1
        DropdownLists = 2
    End Enum

    Friend Enum CustomValuePanelTypes
        ''' <summary>
        ''' Numbering starts at 1, so zero matches no member.
        ''' </summary>
        SubstitutionValuesListBox = 1
        TableFieldPanel = 2
        ControlsPanel = 3
        OpenFileDialog = 4
        EnterValue = 5
        EnterResource = 6
    End Enum


End Namespace
