' A menu component that adds nothing to the component behaviour it inherits.
#Region " Imports "


#End Region

Namespace Designer.CodeGenerator
    Class ImlMenuComponent
        Inherits ImlComponent

    End Class
End Namespace
