' Resolves a component definition to an IML component by passing the definition's Type attribute
' to the factory's panel helper, then initializes that component's state from the definition
' before returning it.
Imports GalvaVik.Designer.Cdf

Namespace Designer.CodeGenerator
Friend Class ImlComponentCache

    Friend Shared Function GetImlComponent(ByVal compDefinition As ComponentDefinition, ByVal inWriteMode As Boolean) As ImlBaseComponent
        If inWriteMode Then
        End If

        Dim comp As ImlBaseComponent
        Dim panelType As String = compDefinition.GetSelfAttribute("Type", Nothing)
        comp = ImlComponentFactory.GetImlPanelHelper(panelType, compDefinition)
        ' Initialization runs with a Nothing first argument, so the component's state depends only
        ' on the definition.
        comp.InitializeState(Nothing, compDefinition)
        Return comp
    End Function


End Class
End Namespace
