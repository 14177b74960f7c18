' Holds a single isAccepted flag, which is False until set.
Namespace DesignerUI
Friend Class AAAAY

    Friend isAccepted As Boolean

End Class

End Namespace
