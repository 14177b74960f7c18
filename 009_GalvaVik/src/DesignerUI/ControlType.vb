' Lists control categories, with All fixed at 0 so that Buttons and DropdownLists take 1 and 2.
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
Enum ControlType
    All = 0
    Buttons
    DropdownLists
End Enum
End Namespace
