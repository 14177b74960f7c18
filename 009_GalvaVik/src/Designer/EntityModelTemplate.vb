' Marker strings in "<!-- NAME -->" form. AppNamespaceTag has the same text as
' TableClassGenerator.AppNamespaceTag, so either constant matches the same marker.
Namespace Designer
    Class EntityModelTemplate
        Friend Const AppNamespaceTag As String = "<!-- APP_NAMESPACE -->"
        Friend Const EntityModelTag As String = "<!-- ENTITY_MODEL -->"
        Friend Const EntityPartialClassesTag As String = "<!-- ENTITY_PARTIAL_CLASSES -->"
        Friend Const EntityTableNameTag As String = "<!-- ENTITY_TABLE_NAME -->"
        Friend Const EntityValuesByNameTag As String = "<!-- ENTITY_VALUES_BY_NAME -->"
        Friend Const FkValuesByNameTag As String = "<!-- FK_VALUES_BY_NAME -->"

    End Class


End Namespace
