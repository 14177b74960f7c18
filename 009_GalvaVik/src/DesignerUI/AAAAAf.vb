' Holds a settingsChanged flag and the lowercase literals "true" and "false".
Namespace DesignerUI
Friend Class AAAAAf

    Friend settingsChanged As Boolean

#Region "Constants"
    Friend Const [True] As String = "true"
    Friend Const [False] As String = "false"

#End Region
End Class

End Namespace
