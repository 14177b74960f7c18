' A form carrying a message text and an exception per instance. Shared flags and a Shared
' hashtable keep error-display settings across all instances.
Imports GalvaVik.Designer
Imports System.Management
Imports System.Web.UI
Imports System.Web.HttpUtility

Namespace DesignerUI
Partial Friend Class AAAAB
    Inherits System.Windows.Forms.Form

    Friend _message_box_text As String

    ''' <summary>
    ''' Only this flag has an initializer; the other Shared Booleans start False.
    ''' </summary>
    Friend Shared _s_show_all_errors_ever As Boolean = True

    Friend Shared _s_save_all_errors As Boolean

    Friend Shared _s_show_first_error_only As Boolean

    Friend _exception As System.Exception

#Region " Collection of all dontShow subsequent error types encountered so far. "
    ''' <summary>
    ''' Not created here, so it stays Nothing until assigned.
    ''' </summary>
    Friend Shared _s_dontAskAgain_StaticErrors_Collection As System.Collections.Hashtable

#End Region

    ''' <summary>
    ''' Fixed dimensions: height 284 and width 554.
    ''' </summary>
    Friend Const FULL_HEIGHT As Integer = 284
    Friend Const FULL_WIDTH As Integer = 554

    Friend Shared _s_already_shown As Boolean
End Class
End Namespace
