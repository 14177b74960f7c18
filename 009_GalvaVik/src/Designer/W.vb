' Obfuscated type names left by the decompiler. They only type fields that nothing reads or
' writes (EntityModelGenerator, AllAboutJoinsDlg, LayoutDesignerControl, GalvaVikConfiguration),
' so no member of them is called.
Namespace Designer.W
    Friend NotInheritable Class x
    End Class
    Friend NotInheritable Class l
    End Class
    Friend NotInheritable Class PageInfo
    End Class
    Friend NotInheritable Class TableInfo
    End Class
End Namespace
