' Value panel kinds numbered from 1; the four members match the first four of
' CustomValuePanelTypes by name and number, 1 to 4.
Option Explicit
Option Strict

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports BaseClasses.Utils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Enum SubstitutionValuePanelTypes
    SubstitutionValuesListBox = 1
    TableFieldPanel
    ControlsPanel
    OpenFileDialog
End Enum
End Namespace
