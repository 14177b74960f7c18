''' <summary>
''' Declares the class, which has no members of its own in this file.
''' </summary>
Friend Class CodeTabFloat

End Class
