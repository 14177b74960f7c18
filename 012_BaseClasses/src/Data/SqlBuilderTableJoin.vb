Namespace Data

End Namespace
