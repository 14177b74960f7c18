Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

' D3, D7: the designer reads each table of a database connection through SchemaLookup.GetTableSchema into a table
' definition (a Definition document with its columns and keys), here from the MariaDB in GALVAVIK_TEST_MYSQL, in the
' install folder (DesignerInstall) with no application open.
Public Class SchemaLookupTests

    Private Shared ReadOnly ConnectionString As String = BaseClassesDatabaseTests.ConnectionString

    Public Class TableScan
        Inherits MarshalByRefObject

        ' Starts table naming as the application wizard does before its steps scan tables, then reads the table.
        Public Function Read(connectionString As String, tableName As String) As String()
            AppInfoSettings.ReplaceWith(AppInfoSettings.CreateApplicationSettings(New AppwizardOptions()))
            TableNamingManager.Restart()
            Dim connection As DatabaseConnection = DatabaseConnection.Parse("Shop", connectionString, "MySql.Data.MySqlClient")
            Dim table As XmlTableDefinition = SchemaLookup.GetTableSchema(tableName, connection)
            Dim parts As New List(Of String) From {table.TableName, table.Definition.GetTableName(), table.HasPrimayKey().ToString()}
            parts.AddRange(table.GetColumns().Select(Function(c) c.DisplayName & ":" & c.DatabaseType & ":" & c.PrimaryKey))
            Return parts.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub ReadsATableDefinitionFromMariaDB()
        BaseClassesDatabaseTests.ExecuteOn(ConnectionString, "DROP TABLE IF EXISTS SchemaProducts",
            "CREATE TABLE SchemaProducts (ProductID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(40) NOT NULL, Price decimal(10,2))")
        Dim domain As AppDomain = Nothing
        Dim scan As TableScan = DesignerInstall.Create(Of TableScan)(domain)
        Try
            Assert.Equal({"SchemaProducts", "SchemaProducts", "True", "ProductID:int:True", "Name:varchar:False", "Price:decimal:False"},
                         scan.Read(ConnectionString, "SchemaProducts"))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

End Class
