' Contract for work run on a BackgroundWorker: DoWork gets the worker and its DoWorkEventArgs and
' returns a Boolean, alongside queries for the step count, the last error and cancel confirmation.
Option Explicit
Option Strict

Imports System.ComponentModel
Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Dialogs
Public Interface IWorkProgress
    Function DoWork(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean
    Function GetMaxSteps() As Integer
    Function GetLastError() As String
    Function GetCancelConfirmation() As Boolean
End Interface
End Namespace
