' Two enums for custom configuration: control categories numbered from All at 0, and value panel
' kinds numbered from 1.
Option Explicit
Option Strict

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports BaseClasses.Utils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.CustomConfig
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Enum CustomControlType
    All = 0
    Buttons
    DropdownLists
End Enum

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Enum CustomValuePanelTypes
    ''' <summary>
    ''' Starting at 1 puts EnterResource at 6 and leaves 0, a variable's default value, without a
    ''' member name.
    ''' </summary>
    SubstitutionValuesListBox = 1
    TableFieldPanel
    ControlsPanel
    OpenFileDialog
    EnterValue
    EnterResource
End Enum
End Namespace
