' Keeps a controlsModified flag for each form. currentInstance and sharedContext are Shared, so
' all forms see them. WM_SYSCOMMAND and SC_CLOSE serve to recognize a system close command.
Option Strict On


Namespace DesignerUI
Partial Friend Class FieldSettingsForm


    Friend controlsModified As Boolean

    Friend Shared currentInstance As FieldSettingsForm
    Friend Const WM_SYSCOMMAND As Integer = 274
    Friend Const SC_CLOSE As Integer = 61536
    Friend Shared sharedContext As FormContext

#Region "Overrides"


#Region "Form Layout / Event Handlers"


#End Region

#End Region

#Region "Error Checking"


#End Region

#Region "Control Setup"


#End Region

#Region "Control Modified"


#End Region
End Class
End Namespace
