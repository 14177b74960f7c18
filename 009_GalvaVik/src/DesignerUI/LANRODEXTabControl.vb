' Subclasses of Syncfusion's TabControlAdv and TabPageAdv whose constructors only call the base
' constructors, adding no behavior.
#Region " Imports "

Imports System
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools

#End Region

Namespace DesignerUI

Public Class LANRODEXTabControl
    Inherits Syncfusion.Windows.Forms.Tools.TabControlAdv

    Sub New()
        MyBase.New()


    End Sub

End Class

Public Class LANRODEXTabPage
    Inherits Syncfusion.Windows.Forms.Tools.TabPageAdv

    Sub New()
        MyBase.New()
    End Sub

End Class

End Namespace
