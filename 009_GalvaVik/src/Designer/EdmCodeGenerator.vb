' Generates entity classes from an .edmx model, plus an "Extended" partial-class file built from
' text templates. CodeGen takes the conceptual-model element out of the .edmx and writes it to a
' temporary .csdl file beside it. It then loads System.Data.Entity.Design by name and drives its
' EntityClassGenerator through reflection to write a .cs or .vb file, adds that file to the
' project and deletes the .csdl. CodeGenExtended loads the .edmx into the TEdmx object model and
' fills a template with the application namespace, the model name and the per-entity-set text that
' CodeGenPartialClasses builds. EdmNamingPolicy maps table, column and key names to generated-code
' names through NamingPolicy, and the trailing constants are the markers replaced in the
' templates.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Reflection
Imports System.Data.Metadata.Edm
Imports System.Management

Namespace Designer
''' <summary>
''' Shared members only; template markers are matched literally, so template files must contain
''' these exact comment strings.
''' </summary>
Friend Class EdmCodeGenerator

    ''' <summary>
    ''' Every failure inside the Try is reported through the delegate instead of being thrown, and
    ''' the temporary .csdl file is removed.
    ''' </summary>
    Public Shared Sub CodeGen(ByVal edmxFile As IO.FileInfo, ByVal language As System.Management.CodeLanguage, ByVal messageDelegate As StatusMessageEventHandler)

        ' Both paths sit beside the .edmx and keep its base name, e.g. C:\M\Model.edmx gives
        ' C:\M\Model.csdl as the temporary input and C:\M\Model.cs or C:\M\Model.vb as the output.
        Dim oldFile As String = System.IO.Path.Combine(edmxFile.DirectoryName, GetFileNameWithNewExtension(edmxFile, ".csdl"))
        Dim newFile As String = System.IO.Path.Combine(edmxFile.DirectoryName, GetFileNameWithNewExtension(edmxFile, GetFileExtensionForLanguageOption(language)))

        Dim xmlElement As XmlElement
        ' ExtractCsdlContent returns Nothing on a load failure or when the conceptual-model
        ' element is absent; WriteContentTo then throws inside the Try, so the failure reaches the
        ' caller only through the delegate.
        xmlElement = ExtractCsdlContent(edmxFile.FullName)
        Dim errors As IList(Of EdmSchemaError)

        Try
            ' A Nothing encoding makes XmlTextWriter write UTF-8; WriteContentTo writes only the
            ' children of ConceptualModels, so the .csdl holds the schema without the edmx
            ' wrapper.
            Using xmlTextWriter As New XmlTextWriter(oldFile, Nothing)
                xmlElement.WriteContentTo(xmlTextWriter)
                xmlTextWriter.Flush()
                xmlTextWriter.Close()
            End Using
            ' Captured now so the same file can be deleted once generation has finished.
            Dim oldFileInfo As New IO.FileInfo(oldFile)

            ' If this assembly can't be loaded, the exception is reported and the .csdl file is
            ' removed in the Catch below.
            Dim an As New AssemblyName("System.Data.Entity.Design, Version=3.5.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
            Dim asm As Assembly
            ' Loading by display name means the project needs no compile-time reference to the
            ' design assembly; if the load fails, the exception goes to the Catch.
            asm = Assembly.Load(an)

            Dim edmCodeGen As Object = asm.CreateInstance("System.Data.Entity.Design.EntityClassGenerator")

            ' The property is set only if it exists; VB maps to 1 and every other language to 0.
            Dim propInfo As PropertyInfo = edmCodeGen.GetType.GetProperty("LanguageOption")
            If propInfo IsNot Nothing Then
                Dim languageOption As Integer = 0
                If language = CodeLanguage.VB Then
                    languageOption = 1
                End If
                propInfo.SetValue(edmCodeGen, languageOption, Nothing)
            End If

            ' Two String parameter types select the GenerateCode(sourcePath, targetPath) overload;
            ' if no such overload exists, nothing is generated and no message is sent, but the
            ' .csdl is still deleted.
            Dim paramType(1) As System.Type
            paramType.SetValue(System.Type.GetType("System.String"), 0)
            paramType.SetValue(System.Type.GetType("System.String"), 1)
            Dim codeGenMethodInfo As MethodInfo = edmCodeGen.GetType.GetMethod("GenerateCode", paramType)

            If codeGenMethodInfo IsNot Nothing Then
                Dim param As Object() = New Object(1) {}
                param(0) = oldFile
                param(1) = newFile
                Dim ret As Object = codeGenMethodInfo.Invoke(edmCodeGen, param)

                ' Each schema error is sent to the delegate as an InternalError message rather
                ' than stopping the run.
                errors = CType(ret, IList(Of EdmSchemaError))

                If errors IsNot Nothing And errors.Count <> 0 Then
                    For Each err As EdmSchemaError In errors
                        messageDelegate(Nothing, New StatusMessageEventArgs(err.Message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal))
                    Next
                End If
                ' The generated file is added to the project even when schema errors were
                ' reported.
                DeploymentTools.AddFileToProject(newFile)
            End If

            'After entity classes have been generated, delete the CSDL file.
            oldFileInfo.Delete()

        Catch ex As Exception
            'Don't bubble up the exception; report it and remove the temporary CSDL file.
            messageDelegate(Nothing, New StatusMessageEventArgs(ex.Message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal))
            ' Cleanup runs only if the .csdl was created before the failure.
            If IO.File.Exists(oldFile) Then
                IO.File.Delete(oldFile)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the edmx:ConceptualModels element, or Nothing when the file cannot be loaded or
    ''' parsed or when any step of the Edmx, Runtime, ConceptualModels chain is missing.
    ''' </summary>
    Private Shared Function ExtractCsdlContent(ByVal inputFileName As String) As System.Xml.XmlElement
        Dim xmlElement As XmlElement = Nothing
        Dim xmlDocument As New XmlDocument()
        Try
            ' With no resolver, the load does not fetch external DTDs or entities that the file
            ' references.
            xmlDocument.XmlResolver = Nothing
            xmlDocument.Load(inputFileName)

            Dim xmlRoot As XmlElement
            Dim xmlNameSpaceMgr As New XmlNamespaceManager(xmlDocument.NameTable)
            ' Elements match only when they are in exactly these namespaces, so .edmx files that
            ' use other namespace URIs yield Nothing.
            xmlNameSpaceMgr.AddNamespace("edmx", "http://schemas.microsoft.com/ado/2007/06/edmx")
            xmlNameSpaceMgr.AddNamespace("edm", "http://schemas.microsoft.com/ado/2006/04/edm")

            xmlRoot = CType(xmlDocument.SelectSingleNode("//edmx:Edmx", xmlNameSpaceMgr), XmlElement)
            If xmlRoot IsNot Nothing Then
                ' An XPath path starting with // searches the whole document, not just the
                ' descendants of the node it is called on.
                Dim xmlRuntime As XmlElement = CType(xmlRoot.SelectSingleNode("//edmx:Runtime", xmlNameSpaceMgr), XmlElement)
                If xmlRuntime IsNot Nothing Then
                    Dim xmlConceptualModels As XmlElement = CType(xmlRuntime.SelectSingleNode("//edmx:ConceptualModels", xmlNameSpaceMgr), XmlElement)
                    If xmlConceptualModels IsNot Nothing Then
                        xmlElement = xmlConceptualModels
                    End If
                End If
            End If
        Catch ex As Exception
            xmlElement = Nothing
        End Try
        Return xmlElement
    End Function


    ''' <summary>
    ''' Strips the last extension and appends the new one: "Model.edmx" with ".csdl" gives
    ''' "Model.csdl", and "A.B.edmx" gives "A.B.csdl".
    ''' </summary>
    Private Shared Function GetFileNameWithNewExtension(ByVal file As FileInfo, ByVal extension As String) As String
        Dim newFileName As String = file.Name.Substring(0, file.Name.Length - file.Extension.Length)
        newFileName = newFileName & extension
        Return newFileName
    End Function

    ''' <summary>
    ''' Any language other than CSharp gets ".vb".
    ''' </summary>
    Private Shared Function GetFileExtensionForLanguageOption(ByVal language As System.Management.CodeLanguage) As String
        If (language = CodeLanguage.CSharp) Then
            Return ".cs"
        Else
            Return ".vb"
        End If
    End Function


    ''' <summary>
    ''' Unlike CodeGen, a load failure here is thrown to the caller instead of being reported
    ''' through the delegate.
    ''' </summary>
    Public Shared Sub CodeGenExtended(ByVal edmxFile As IO.FileInfo, ByVal language As System.Management.CodeLanguage, ByVal messageDelegate As StatusMessageEventHandler)
        Dim edmx As GalvaVik.Designer.EdmxDom.TEdmx
        Dim ex As Exception = New Exception()
        If Not GalvaVik.Designer.EdmxDom.TEdmx.LoadFromFile(edmxFile.FullName, edmx, ex) Then
            Throw ex
        End If
        ' The model name is the text before the first dot, e.g. "Northwind.edmx" gives
        ' "Northwind", and the output file becomes "NorthwindExtended.cs" or
        ' "NorthwindExtended.vb".
        Dim entityModelName As String = edmxFile.Name.Substring(0, edmxFile.Name.IndexOf("."))
        Dim extendedFileName As String = System.IO.Path.Combine(edmxFile.DirectoryName, edmxFile.Name.Replace(entityModelName, entityModelName + "Extended").Replace(".edmx", GetFileExtensionForLanguageOption(language)))
        ' The template file name is built from the language, e.g. EntityObjectExtended.cs.txt
        ' inside the template directory.
        Dim templatePath As String = DataAccessGenerator.GetTempalteDir() & "EntityObjectExtended" & GetFileExtensionForLanguageOption(language) & ".txt"
        Dim templateContents As String = CommonUtils.ReadTextFile(templatePath)
        Dim sb As New StringBuilder(templateContents)
        sb.Replace(APP_NAMESPACE, ApplicationFunctions.GetApplicationNamespace)
        sb.Replace(ENTITY_MODEL, entityModelName)
        ' If CodeGenPartialClasses returns Nothing, StringBuilder.Replace removes the marker.
        sb.Replace(ENTITY_PARTIAL_CLASSES, CodeGenPartialClasses(edmx, language))
        SharedUtils.WriteTextFile(extendedFileName, sb.ToString, False, True, "UTF8")
        DeploymentTools.AddFileToProject(extendedFileName)
    End Sub

    ''' <summary>
    ''' Builds one filled copy of the partial-class template for each entity set in the first
    ''' storage-model entity container, concatenated in container order; returns Nothing when the
    ''' edmx has no Runtime item.
    ''' </summary>
    Public Shared Function CodeGenPartialClasses(ByVal edmx As GalvaVik.Designer.EdmxDom.TEdmx, ByVal language As System.Management.CodeLanguage) As String
        Dim templatePath As String = DataAccessGenerator.GetTempalteDir() & "EntityObjectPartial" & GetFileExtensionForLanguageOption(language) & ".txt"
        Dim templateContents As String = CommonUtils.ReadTextFile(templatePath)
        Dim codeGen As New StringBuilder()
        Dim aItem As Object
        Dim runtime As EdmxDom.TRuntime = Nothing
        Dim container As GalvaVik.Designer.EdmxDom.EntityContainer = Nothing
        For Each aItem In edmx.Items
            If TypeOf aItem Is GalvaVik.Designer.EdmxDom.TRuntime Then
                runtime = CType(aItem, EdmxDom.TRuntime)
                Exit For
            End If
        Next

        If runtime Is Nothing Then
            Return Nothing
        End If

        ' Entity set names are then treated as table names for the data-access cache lookup.
        container = runtime.StorageModels.Schema.EntityContainer(0)

        For Each aItem In container.Items
            If TypeOf aItem Is GalvaVik.Designer.EdmxDom.EntityContainerEntitySet Then
                Dim entitySet As GalvaVik.Designer.EdmxDom.EntityContainerEntitySet = CType(aItem, GalvaVik.Designer.EdmxDom.EntityContainerEntitySet)
                Dim tableName As String = entitySet.Name
                Dim cacheEntry As DataAccessBuilder.CacheEntry = CacheUtils.GetDataAccessBuilderData(tableName)
                Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = cacheEntry.TableDef
                Dim sb As New StringBuilder(templateContents)
                sb.Replace(ENTITY_TABLE_NAME, EdmNamingPolicy.GetTableName(tableDef.TableName))
                Dim fkvalues As New StringBuilder()
                Dim columnvalues As New StringBuilder()

                ' A column is emitted when it is a primary key or is not the child column of an
                ' explicit foreign key, so a column that is both a key and an explicit foreign key
                ' is still emitted.
                For Each col As GalvaVik.Designer.SchemaManagement.ColumnDefinition In tableDef.GetColumns
                    Dim isFkColumn As Boolean
                    isFkColumn = (col.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0)
                    If col.PrimaryKey OrElse Not isFkColumn Then
                        Dim colName As String
                        If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                            colName = EdmNamingPolicy.GetColumnName(tableDef.TableName, col.UniqueName)
                        Else
                            colName = EdmNamingPolicy.GetColumnName(tableDef.TableName, col.UniqueName)
                        End If
                        ' Case clauses are written only for C#; for VB the builders stay empty and
                        ' both markers are replaced with nothing.
                        If language = CodeLanguage.CSharp Then
                            columnvalues.Append("                case (""" & colName & """):" & vbCrLf)
                            columnvalues.Append("                    return this." & colName & ";" & vbCrLf)
                        End If
                    End If
                Next


                Dim fkList As ArrayList = tableDef.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                For Each fk As GalvaVik.Designer.SchemaManagement.ForeignKey In fkList
                    Dim fkname As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
                    Dim fkparent As String
                    ' A self-referencing key gets a different reference name, e.g. a parent whose
                    ' GetTableName result is "Employee" yields "Employee2Reference" instead of
                    ' "EmployeeReference".
                    If fk.ParentTable = fk.ChildTableName Then
                        fkparent = EdmNamingPolicy.GetTableName(fk.ParentTable) & "2Reference"
                    Else
                        fkparent = EdmNamingPolicy.GetTableName(fk.ParentTable) & "Reference"
                    End If
                    If language = CodeLanguage.CSharp Then
                        fkvalues.Append("                case (""" & fkname & """):" & vbCrLf)
                        fkvalues.Append("                    return EntityUtils.EntityKeyToKeyValue(this." & fkparent & ".EntityKey);" & vbCrLf)
                        ' When the naming policy changes the key name, a second case under the raw
                        ' name returns the same value, so both spellings resolve.
                        If fkname <> fk.Name Then
                            fkvalues.Append("                case (""" & fk.Name & """):" & vbCrLf)
                            fkvalues.Append("                    return EntityUtils.EntityKeyToKeyValue(this." & fkparent & ".EntityKey);" & vbCrLf)
                        End If
                    End If
                Next

                sb.Replace(ENTITY_VALUES_BY_NAME, columnvalues.ToString)
                sb.Replace(FK_VALUES_BY_NAME, fkvalues.ToString)

                codeGen.Append(sb)

            End If
        Next

        Return codeGen.ToString()

    End Function


    ''' <summary>
    ''' Every occurrence of each marker is replaced, because StringBuilder.Replace replaces all
    ''' matches.
    ''' </summary>
    Friend Const ENTITY_TABLE_NAME As String = "<!-- ENTITY_TABLE_NAME -->"
    Friend Const ENTITY_PARTIAL_CLASSES As String = "<!-- ENTITY_PARTIAL_CLASSES -->"
    Friend Const APP_NAMESPACE As String = "<!-- APP_NAMESPACE -->"
    Friend Const ENTITY_MODEL As String = "<!-- ENTITY_MODEL -->"
    Friend Const ENTITY_VALUES_BY_NAME As String = "<!-- ENTITY_VALUES_BY_NAME -->"
    Friend Const FK_VALUES_BY_NAME As String = "<!-- FK_VALUES_BY_NAME -->"

End Class

Class EdmNamingPolicy

    ''' <summary>
    ''' The untyped parameter is converted with CStr before it goes to NamingPolicy.
    ''' </summary>
    Public Shared Function GetTableName(ByVal tableName) As String
        Return NamingPolicy.GetTableName(CStr(tableName))
    End Function

    Public Shared Function GetColumnName(ByVal tableName As String, ByVal columnName As String) As String
        Dim name As String = NamingPolicy.GetColumnName(columnName)
        ' The comparison uses the raw table and column names, e.g. a column "Orders" in table
        ' "Orders" becomes the mapped name plus "1".
        If tableName = columnName Then 'Name same as table name is okay in other modules, not okay in Entity Framework
            name &= "1"
        End If
        Return name
    End Function

    Public Shared Function GetForeignKeyName(ByVal fkName) As String
        Return NamingPolicy.GetColumnName(CStr(fkName))
    End Function

    ''' <summary>
    ''' "Orders.OrderID" gives "OrderID"; a name without a dot is returned unchanged.
    ''' </summary>
    Public Shared Function GetColumnNameFromUniqueName(ByVal columnUniqueName As String) As String
        If columnUniqueName.Contains(".") Then
            Return columnUniqueName.Substring(columnUniqueName.IndexOf(".") + 1)
        Else
            Return columnUniqueName
        End If
    End Function

    ''' <summary>
    ''' "Orders.OrderID" gives "Orders"; a name without a dot gives Nothing.
    ''' </summary>
    Public Shared Function GetTableNameFromUniqueName(ByVal columnUniqueName As String) As String
        If columnUniqueName.Contains(".") Then
            Return columnUniqueName.Substring(0, columnUniqueName.IndexOf("."))
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The entity set name is the table name passed through GetTableName.
    ''' </summary>
    Public Shared Function GetEntitySetName(ByRef tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition) As String
        If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
            Return GetTableName(tableDef.TableName)
        Else
            Return GetTableName(tableDef.TableName)
        End If
    End Function


    ''' <summary>
    ''' If the linked table definition cannot be found or mapped, the raw table name is returned.
    ''' </summary>
    Public Shared Function GetEntitySetName(ByVal tableName As String) As String
        Try
            Dim tableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Return GetEntitySetName(tableDef)
        Catch ex As Exception
            Return tableName
        End Try
    End Function

End Class

End Namespace
