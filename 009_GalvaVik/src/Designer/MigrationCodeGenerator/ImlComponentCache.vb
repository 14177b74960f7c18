' Hands a layout element and its component definition to ImlComponentFactory and returns whatever
' it builds; nothing is cached here, and the inWriteMode flag does not affect the result.
Imports System.Web.UI
Imports System.Xml

Namespace Designer.MigrationCodeGenerator
    Friend Class ImlComponentCache

        Public Sub New()
        End Sub

        Friend Shared Function GetImlComponent(ByVal layoutElement As XmlElement, _
                                               ByVal compDefinition As Cdf.ComponentDefinition, _
                                               ByVal inWriteMode As Boolean) As ImlComponent

            If inWriteMode Then
            End If

            Return ImlComponentFactory.GetImlComponent(layoutElement, compDefinition)

        End Function
    End Class

End Namespace
