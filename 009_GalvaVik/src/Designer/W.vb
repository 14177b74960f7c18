' Obfuscated type names left by the decompiler. They only type fields that nothing reads or
' writes (TableClassGenerator, TreeProgressDialog, EntityModelGenerator and DesignerUI forms),
' so no member of them is called.
Namespace Designer.W
    Friend NotInheritable Class x
    End Class
    Friend NotInheritable Class t
    End Class
    Friend NotInheritable Class l
    End Class
    Friend NotInheritable Class PageInfo
    End Class
    Friend NotInheritable Class TableInfo
    End Class
    Friend NotInheritable Class ColumnDefinition
    End Class
    Friend NotInheritable Class SchemaInfo
    End Class
    Friend NotInheritable Class SchemaManager
    End Class
End Namespace

Namespace DesignerUI.W
    Friend NotInheritable Class V
    End Class
End Namespace
