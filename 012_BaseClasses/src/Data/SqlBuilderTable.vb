Namespace Data
End Namespace
