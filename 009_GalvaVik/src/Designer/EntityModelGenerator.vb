' Instance state for building an entity model: database info, project, code language, four schema
' objects and an edmx document object, the model, namespace and output path strings, and an
' isGenerated flag.
Namespace Designer

    Class EntityModelGenerator
        Friend databaseInfo As GalvaVik.Designer.W.x
        Friend isGenerated As Boolean
        Friend project As AAE
        Friend codeLanguage As AAu.az
        Friend storageSchema As GalvaVik.Designer.U.T
        Friend conceptualSchema As GalvaVik.Designer.U.Au
        Friend edmxDocument As GalvaVik.Designer.U.AAD
        Friend mappingSchema As GalvaVik.Designer.U.Ao
        Friend designerSchema As GalvaVik.Designer.U.AAE
        Friend modelName As String
        Friend namespaceName As String
        Friend outputPath As String
    End Class

End Namespace
