Imports System.Resources
Imports System.Windows.Forms.Design
Imports BaseClasses
Imports BaseClasses.Data
Imports GalvaVik.Data

Partial Public Class CustomSmartTagAction
End Class
