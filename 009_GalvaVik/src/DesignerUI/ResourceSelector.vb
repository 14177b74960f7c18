' Keeps the chosen resource name and a "Displays as: " caption prefix.
Namespace DesignerUI
Partial Friend Class ResourceSelector

    Friend selectedResource As String
    Friend Const DisplaysAsPrefix As String = "Displays as: "

End Class
End Namespace
