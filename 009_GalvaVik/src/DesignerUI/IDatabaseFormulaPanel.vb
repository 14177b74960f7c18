' Contract for a panel that loads a ColumnDefinition through LoadTBF, with Initialize,
' RefreshDatabaseFormula and a Boolean Save, plus the apply attribute's name and default value.
Option Explicit
Option Strict

Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Interface IDatabaseFormulaPanel

    Function Save() As Boolean
    Sub RefreshDatabaseFormula()
    Sub LoadTBF(ByVal schema As SchemaManagement.ColumnDefinition)
    Sub Initialize()
    ReadOnly Property ApplyAttributeName() As String
    ReadOnly Property DefaultValueOfApply() As Boolean

End Interface
End Namespace
