' Declares a pages queue and three events for processing it and reporting progress. Each event is
' typed by a delegate below, so UpdateProgress handlers receive a message and an integer step
' size.
Namespace DesignerUI
Friend Class dlgPagesSecurity

    Friend m_pagesQueue As GalvaVik.Designer.PagesQueue

    Friend Event ProcessPagesQueue As ProcessPagesQueueEventHandler
    Friend Event ProgressBarDone As ProgressBarDoneEventHandler
    Friend Event UpdateProgress As UpdateProgressEventHandler

    Public Delegate Sub ProcessPagesQueueEventHandler(ByVal e As GalvaVik.Designer.PagesQueueEventArgs)
    Public Delegate Sub ProgressBarDoneEventHandler()
    Public Delegate Sub UpdateProgressEventHandler(ByVal message As String, ByVal stepSize As Integer)
End Class
End Namespace
