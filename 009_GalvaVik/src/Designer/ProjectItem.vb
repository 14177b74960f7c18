Namespace Designer
    ''' <summary>
    ''' The project item a configuration panel edits; the panels only keep and hand it on.
    ''' </summary>
    Friend Class ProjectItem
    End Class
End Namespace
