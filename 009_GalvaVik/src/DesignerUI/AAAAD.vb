' Holds process-wide state for a page tree and a browser view. This includes image file names and
' tool-tip texts for customized and unmarked pages, the current page, panel, control, file and
' code selections, and browser capability flags. It also holds an event for browser readiness and
' tables of node states. Every field is Shared, so all users of the class read and write one copy.
Imports System.Threading

Namespace DesignerUI
Friend Class AAAAD

#Region "Constants"

    Friend Shared ReadOnly UNCUSTOMIZED_IMAGE As String = "UncustomizedPage.gif"
    Friend Shared ReadOnly CUSTOMIZED_IMAGE As String = "ChangedPage.gif"


    Friend Shared ReadOnly TOOL_TIP_PERMANENT_PENCIL As String = "customized"
    Friend Shared ReadOnly TOOL_TIP_UNMARKED_PENCIL As String = "unmarked"

    ''' <summary>
    ''' Shared ReadOnly fields can be assigned only in a Shared constructor of this class. Declared
    ''' without an initializer, they start as Nothing.
    ''' </summary>
    Friend Shared ReadOnly ADDITIONAL_IMAGE_1 As String
    Friend Shared ReadOnly ADDITIONAL_IMAGE_2 As String
    Friend Shared ReadOnly ADDITIONAL_IMAGE_3 As String
    Friend Shared ReadOnly ADDITIONAL_IMAGE_4 As String
    Friend Shared ReadOnly ADDITIONAL_TOOL_TIP_1 As String
    Friend Shared ReadOnly ADDITIONAL_TOOL_TIP_2 As String
    Friend Shared ReadOnly ADDITIONAL_TOOL_TIP_3 As String
    Friend Shared ReadOnly ADDITIONAL_TOOL_TIP_4 As String

#End Region

#Region "Private Shared Variables"

    ''' <summary>
    ''' These start as empty strings rather than Nothing, so length and equality checks need no null
    ''' test.
    ''' </summary>
    Friend Shared selectedPage As String = ""
    Friend Shared selectedPanel As String = ""
    Friend Shared selectedControl As String = ""
    Friend Shared selectedFile As String = ""
    Friend Shared selectedCode As String = ""

    ''' <summary>
    ''' The support flags start True. browserVersion has no initializer and holds Nothing until it
    ''' is assigned.
    ''' </summary>
    Friend Shared expandableImageSupported As Boolean = True
    Friend Shared browserSupported As Boolean = True
    Friend Shared scriptSupported As Boolean = True
    Friend Shared browserVersion As String

    ''' <summary>
    ''' With an AutoResetEvent, WaitOne blocks until Set is called. Each Set releases one waiting
    ''' thread and then resets, so a second waiter blocks until the next Set.
    ''' </summary>
    Friend Shared browserReadyEvent As AutoResetEvent

    ''' <summary>
    ''' A Hashtable allows many readers alongside one writer; concurrent writers need a lock around
    ''' writes.
    ''' </summary>
    Friend Shared nodeExpandedStates As Hashtable

    Friend Shared nodeStates As Hashtable

    Friend Shared isRefreshing As Boolean

#End Region

End Class

End Namespace
