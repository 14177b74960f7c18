' Builds a fixed, in-code schema description for a database file whose name is passed to the base
' class. It describes ten tables, each a ReferenceTable whose TableColumns list holds
' ReferenceColumn entries made of a name, a type and a size string. All the work happens in the
' constructor. It fills a local table list block by block, publishes that list through the
' inherited DBTables member, and then sets the inherited DBMore member to a list of dotted
' strings. Every value is a literal, so a change to the file's schema needs a matching edit here.
Imports System.Collections.Generic
Namespace Designer
Friend Class ReferenceSW_CE
    Inherits ReferenceDB

    ''' <summary>
    ''' Takes no arguments, so every instance gets an identical description. The file name goes to
    ''' the base constructor first because VB requires MyBase.New to be the first statement.
    ''' </summary>
    Friend Sub New()
        MyBase.New("Southwind.sdf")

        ' This local list shadows the inherited DBTables, since VB names ignore case. The base
        ' cannot see it until the Me.DBTables assignment at the end.
        Dim DBTables As New List(Of ReferenceTable)
        Dim L As List(Of ReferenceColumn)
        Dim DBTable As ReferenceTable

        ' Each table block starts with a fresh column list; reusing one list would make every
        ' table share and accumulate the same columns. Tables are added in name order, Categories
        ' through Suppliers, and columns keep the order in which they are added.
        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Categories")
        ' The size string depends on the type. It is a dotted pair for int, smallint, money and
        ' bit, a plain number for nvarchar, real, ntext and image, and an empty string for
        ' datetime.
        L.Add(New ReferenceColumn("CategoryID", "int", "10.0"))
        L.Add(New ReferenceColumn("CategoryName", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Description", "ntext", "536870911"))
        L.Add(New ReferenceColumn("Picture", "image", "1073741823"))
        L.Add(New ReferenceColumn("Article", "image", "1073741823"))
        L.Add(New ReferenceColumn("ArticlePath", "nvarchar", "255"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Customers")
        L.Add(New ReferenceColumn("CustomerID", "nvarchar", "5"))
        L.Add(New ReferenceColumn("CompanyName", "nvarchar", "40"))
        L.Add(New ReferenceColumn("ContactName", "nvarchar", "30"))
        L.Add(New ReferenceColumn("EmailAddress", "nvarchar", "255"))
        L.Add(New ReferenceColumn("ContactTitle", "nvarchar", "30"))
        L.Add(New ReferenceColumn("Address", "nvarchar", "60"))
        L.Add(New ReferenceColumn("City", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Region", "nvarchar", "15"))
        L.Add(New ReferenceColumn("PostalCode", "nvarchar", "10"))
        L.Add(New ReferenceColumn("Country", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Phone", "nvarchar", "24"))
        L.Add(New ReferenceColumn("Fax", "nvarchar", "24"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        ' The table name contains a space and is stored exactly as written, so any SQL built from
        ' it must delimit the identifier.
        DBTable = New ReferenceTable("Order Details")
        L.Add(New ReferenceColumn("OrderID", "int", "10.0"))
        L.Add(New ReferenceColumn("ProductID", "int", "10.0"))
        L.Add(New ReferenceColumn("UnitPrice", "money", "19.4"))
        L.Add(New ReferenceColumn("Quantity", "smallint", "5.0"))
        L.Add(New ReferenceColumn("Discount", "real", "24"))
        L.Add(New ReferenceColumn("Amount", "money", "19.4"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Orders")
        L.Add(New ReferenceColumn("OrderID", "int", "10.0"))
        L.Add(New ReferenceColumn("CustomerID", "nvarchar", "5"))
        L.Add(New ReferenceColumn("SalesRepID", "int", "10.0"))
        L.Add(New ReferenceColumn("OrderDate", "datetime", ""))
        L.Add(New ReferenceColumn("RequiredDate", "datetime", ""))
        L.Add(New ReferenceColumn("ShippedDate", "datetime", ""))
        L.Add(New ReferenceColumn("ShipVia", "int", "10.0"))
        L.Add(New ReferenceColumn("Freight", "money", "19.4"))
        L.Add(New ReferenceColumn("ShipName", "nvarchar", "40"))
        L.Add(New ReferenceColumn("ShipAddress", "nvarchar", "60"))
        L.Add(New ReferenceColumn("ShipCity", "nvarchar", "15"))
        L.Add(New ReferenceColumn("ShipRegion", "nvarchar", "15"))
        L.Add(New ReferenceColumn("ShipPostalCode", "nvarchar", "10"))
        L.Add(New ReferenceColumn("ShipCountry", "nvarchar", "15"))
        L.Add(New ReferenceColumn("CreatedBy", "int", "10.0"))
        L.Add(New ReferenceColumn("CreatedOn", "datetime", ""))
        L.Add(New ReferenceColumn("UpdatedBy", "int", "10.0"))
        L.Add(New ReferenceColumn("UpdatedOn", "datetime", ""))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Products")
        L.Add(New ReferenceColumn("ProductID", "int", "10.0"))
        L.Add(New ReferenceColumn("ProductName", "nvarchar", "40"))
        L.Add(New ReferenceColumn("SupplierID", "int", "10.0"))
        L.Add(New ReferenceColumn("CategoryID", "int", "10.0"))
        L.Add(New ReferenceColumn("QuantityPerUnit", "nvarchar", "20"))
        L.Add(New ReferenceColumn("UnitPrice", "money", "19.4"))
        L.Add(New ReferenceColumn("UnitsInStock", "smallint", "5.0"))
        L.Add(New ReferenceColumn("UnitsOnOrder", "smallint", "5.0"))
        L.Add(New ReferenceColumn("ReorderLevel", "smallint", "5.0"))
        L.Add(New ReferenceColumn("Discontinued", "bit", "1.0"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Roles")
        L.Add(New ReferenceColumn("RoleId", "int", "10.0"))
        L.Add(New ReferenceColumn("RoleName", "nvarchar", "255"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("SalesRep")
        L.Add(New ReferenceColumn("SalesRepID", "int", "10.0"))
        L.Add(New ReferenceColumn("LastName", "nvarchar", "20"))
        L.Add(New ReferenceColumn("FirstName", "nvarchar", "10"))
        L.Add(New ReferenceColumn("Title", "nvarchar", "30"))
        L.Add(New ReferenceColumn("EmailAddress", "nvarchar", "255"))
        L.Add(New ReferenceColumn("BirthDate", "datetime", ""))
        L.Add(New ReferenceColumn("HireDate", "datetime", ""))
        L.Add(New ReferenceColumn("Address", "nvarchar", "60"))
        L.Add(New ReferenceColumn("City", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Region", "nvarchar", "15"))
        L.Add(New ReferenceColumn("PostalCode", "nvarchar", "10"))
        L.Add(New ReferenceColumn("Country", "nvarchar", "15"))
        L.Add(New ReferenceColumn("HomePhone", "nvarchar", "24"))
        L.Add(New ReferenceColumn("Extension", "nvarchar", "4"))
        L.Add(New ReferenceColumn("ReportsTo", "int", "10.0"))
        L.Add(New ReferenceColumn("Password", "nvarchar", "255"))
        L.Add(New ReferenceColumn("Photo", "image", "1073741823"))
        L.Add(New ReferenceColumn("Notes", "ntext", "536870911"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("SalesRepRoles")
        ' This column is spelled SalesRepId with a lowercase d, unlike the SalesRepID column of
        ' SalesRep; names are kept verbatim.
        L.Add(New ReferenceColumn("SalesRepId", "int", "10.0"))
        L.Add(New ReferenceColumn("RoleId", "int", "10.0"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Shippers")
        L.Add(New ReferenceColumn("ShipperID", "int", "10.0"))
        L.Add(New ReferenceColumn("CompanyName", "nvarchar", "40"))
        L.Add(New ReferenceColumn("Phone", "nvarchar", "24"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        L = New List(Of ReferenceColumn)
        DBTable = New ReferenceTable("Suppliers")
        L.Add(New ReferenceColumn("SupplierID", "int", "10.0"))
        L.Add(New ReferenceColumn("CompanyName", "nvarchar", "40"))
        L.Add(New ReferenceColumn("ContactName", "nvarchar", "30"))
        L.Add(New ReferenceColumn("ContactTitle", "nvarchar", "30"))
        L.Add(New ReferenceColumn("Address", "nvarchar", "60"))
        L.Add(New ReferenceColumn("City", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Region", "nvarchar", "15"))
        L.Add(New ReferenceColumn("PostalCode", "nvarchar", "10"))
        L.Add(New ReferenceColumn("Country", "nvarchar", "15"))
        L.Add(New ReferenceColumn("Phone", "nvarchar", "24"))
        L.Add(New ReferenceColumn("Fax", "nvarchar", "24"))
        L.Add(New ReferenceColumn("HomePage", "ntext", "536870911"))
        DBTable.TableColumns = L
        DBTables.Add(DBTable)

        ' The Me qualifier is what reaches the inherited member; without it the statement would
        ' assign the local list to itself.
        Me.DBTables = DBTables

        ' Each entry joins a table name and an item with a dot. None of these items appears among
        ' the columns listed above for that table.
        Dim DBmore As New List(Of String)
        DBmore.AddRange(New String() _
        {"SalesRep.2", "SalesRep.Latitude", "SalesRep.Longitude", _
         "Products.1", "Products.Photo"
        })
        ' Like DBTables, the local DBmore differs from the member only in case, so Me is needed to
        ' reach the inherited DBMore.
        Me.DBMore = DBmore

    End Sub


End Class
End Namespace
