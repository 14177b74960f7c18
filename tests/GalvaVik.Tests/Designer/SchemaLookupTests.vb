Imports System.Windows.Forms
Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The designer reads each table of a database connection through SchemaLookup.GetTableSchema into a table
' definition (a Definition document with its columns and keys), here from the MariaDB in GALVAVIK_TEST_MYSQL, in the
' install folder (DesignerInstall) with no application open.
<Collection("WinForms")>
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

        ' The alias the table's definition is given from its name, as Read reads the table.
        Public Function AliasOf(connectionString As String, tableName As String) As String
            AppInfoSettings.ReplaceWith(AppInfoSettings.CreateApplicationSettings(New AppwizardOptions()))
            TableNamingManager.Restart()
            Dim connection As DatabaseConnection = DatabaseConnection.Parse("Shop", connectionString, "MySql.Data.MySqlClient")
            Return SchemaLookup.GetTableSchema(tableName, connection).TableAliasName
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

    ' A table whose name is longer than 30 characters gets an alias of 30 characters at most, as the runtime needs.
    <Fact>
    Public Sub ALongTableNameGetsAnAliasOfThirtyCharactersAtMost()
        BaseClassesDatabaseTests.ExecuteOn(ConnectionString, "DROP TABLE IF EXISTS CustomerOrderLineItemDetailsArchive",
            "CREATE TABLE CustomerOrderLineItemDetailsArchive (ItemID int NOT NULL PRIMARY KEY)")
        Dim domain As AppDomain = Nothing
        Dim scan As TableScan = DesignerInstall.Create(Of TableScan)(domain)
        Try
            Dim tableAlias As String = scan.AliasOf(ConnectionString, "CustomerOrderLineItemDetailsArchive")
            Assert.StartsWith("CustomerOrderLine", tableAlias)
            Assert.InRange(tableAlias.Length, 1, 30)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ' On a copy of the application fixture whose tables have a column added in the database: in the Databases view
    ' the table's Scan for Schema Changes and Accept Schema Changes, then the other table's Accept Changes for Selected
    ' Table (the connection's Synchronize Database Schema), then Rebuild All and the table's Add page from the web
    ' server; returns the build's message and errors, the message boxes, and last the page.
    Public Class SchemaChangesSession
        Inherits BuildSession

        Public Function AcceptAndBuild(table As String, selected As String) As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            Dim click As Action(Of String, MenuItem) = Sub(name, item)
                                                          tree.SelectedNode = tree.DatabaseNode.Nodes.Cast(Of TreeNode)().SelectMany(Function(c) c.Nodes.Cast(Of TreeNode)()).
                                                              First(Function(n) n.Text = "Tables").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
                                                          item.PerformClick()
                                                          DesignerWindow.Pump(1)
                                                      End Sub
            click(table, tree.miScanForChanges)
            click(table, tree.miAcceptChanges)
            Answer("Your database schema changes are detected", DialogResult.OK)
            click(selected, tree.miDatabase_AcceptChangesForSelectedTab)
            Return RebuildAll(Nothing, False, table & "/Add-" & table & ".aspx")
        End Function
    End Class

    ' The table's unique name (connection%table), by which the Databases view scans and accepts it, became the
    ' table name of its definition (Rebuild All then ended "Finished with errors."), and Accept Changes for Selected Table
    ' refused a table's node ("Please select a table or view in the Databases folder.").
    <Fact>
    Public Sub AcceptedSchemaChangesKeepTheTableNameAndBuild()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-schema", DesignerFixture.AppName))
        Dim definitions As String = Path.Combine(folder, "App_Code", "Data Access Layer")
        BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "ALTER TABLE Customers ADD Email varchar(80)", "ALTER TABLE Products ADD Note varchar(80)")
        Try
            Dim built As String() = DesignerFixture.Run(Function(s As SchemaChangesSession) s.AcceptAndBuild("Customers", "Products"), folder)
            Dim shown As String = String.Join(Environment.NewLine, built)
            Assert.True(built(0) = "Finished.", shown)
            Assert.Contains("<TableName>Customers</TableName>", File.ReadAllText(Path.Combine(definitions, "Customers.xml")))
            Assert.True(built.Last().Contains("Email"), shown)
            Assert.Contains("Note", File.ReadAllText(Path.Combine(definitions, "Products.xml")))
        Finally
            BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "ALTER TABLE Customers DROP COLUMN Email", "ALTER TABLE Products DROP COLUMN Note")
        End Try
    End Sub

End Class
