Namespace Designer
    ''' <summary>
    ''' Pages waiting for the page security dialog (dlgPagesSecurity) to process them, first in,
    ''' first out.
    ''' </summary>
    Friend Class PagesQueue
        Inherits System.Collections.Queue
    End Class

    ''' <summary>
    ''' Raised by dlgPagesSecurity.ProcessPagesQueue.
    ''' </summary>
    Friend Class PagesQueueEventArgs
        Inherits System.EventArgs
    End Class
End Namespace
