' Who a permission applies to, with Everyone fixed at 0 so that an unset value means Everyone, up
' to SpecificRole at 4.
Option Explicit
Option Strict

Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Enum PermissionType
    Everyone = 0
    NoOne
    SignedIn
    NotSignedIn
    SpecificRole
End Enum

End Namespace
