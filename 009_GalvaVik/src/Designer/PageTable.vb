' Pairs one XML table definition with one set of predefined page properties; the constructor
' stores both as given, without checking either for Nothing.
Namespace Designer
    Friend Class PageTable

        Friend Property TableDef As SchemaManagement.XmlTableDefinition
        Friend Property PredefinedPage As PreDefinedPageProperties

        Friend Sub New(ByVal tableDefinition As SchemaManagement.XmlTableDefinition, ByVal predefinedPageProperties As PreDefinedPageProperties)
            Me.TableDef = tableDefinition
            Me.PredefinedPage = predefinedPageProperties

        End Sub


    End Class
End Namespace
