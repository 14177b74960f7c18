''' <summary>
''' Declares the class, adding no members in this file.
''' </summary>
Friend Class FilterWizard

End Class
