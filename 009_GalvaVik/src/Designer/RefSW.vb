' Describes the tables and columns of the database file named in the base constructor call. Every
' table and column name is written out in the code, and the constructor reads nothing. A single
' constructor does all the work. It passes the file name to ReferenceDB, builds 23 ReferenceTable
' objects one after another in a local list, and only then assigns that list to DBTables. Each
' table block repeats the same steps: new column list, new table, columns added in order, list
' attached, table appended. Last, a separate list of dotted strings is built and stored in DBMore.
Namespace Designer

Friend Class RefSW
    Inherits ReferenceDB

    Friend Sub New()
        ' The base constructor receives only the file name. DBTables and DBMore are assigned by
        ' this constructor after MyBase.New returns, so this class has not yet set them while the
        ' base constructor runs.
        MyBase.New("Southwind.mdb")
        Dim tbl As ReferenceTable
        Dim cols As List(Of ReferenceColumn)
        ' tbl and cols are reused for every table. tables collects all of them and is handed to
        ' DBTables once, at the end.
        Dim tables As New List(Of ReferenceTable)

        ' Alphabetical List of Products
        cols = New List(Of ReferenceColumn)
        ' Each block creates a new column list before creating its table, so the Add calls below
        ' go into a fresh list. Skipping the New would send these columns into the list object
        ' already given to the previous table.
        tbl = New ReferenceTable("Alphabetical List of Products")
        ' Each ReferenceColumn takes a name, a type name and a third string. In this file the
        ' third string is the same for every column of a given type: Long Integer is always 10.0,
        ' Integer 5.0, Currency 19.4, Single 7, Yes/No 2, Memo 64000 and Ole Object 1073741824,
        ' and Date/Time is empty. Text columns carry a per-column number instead, such as 40 for
        ' ProductName. A new column should follow that pattern.
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("SupplierID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CategoryID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("QuantityPerUnit", "Text", "20"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("UnitsInStock", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("UnitsOnOrder", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("ReorderLevel", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discontinued", "Yes/No", "2"))
        ' CategoryName is the only column here beyond the ten that Products lists, in the same
        ' order. The two blocks are independent, so a change to one table's shared columns must be
        ' repeated by hand in the other.
        cols.Add(New ReferenceColumn("CategoryName", "Text", "15"))
        ' The list is attached only after all its columns have been added, and cols is not touched
        ' again until the next block replaces it.
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Categories
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Categories")
        cols.Add(New ReferenceColumn("CategoryID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CategoryName", "Text", "15"))
        cols.Add(New ReferenceColumn("Description", "Memo", "64000"))
        cols.Add(New ReferenceColumn("Picture", "Ole Object", "1073741824"))
        cols.Add(New ReferenceColumn("Article", "Ole Object", "1073741824"))
        cols.Add(New ReferenceColumn("ArticlePath", "Text", "255"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Category Sales for 2011
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Category Sales for 2011")
        ' Column names are stored exactly as given, including names such as Expr1. Nothing here
        ' derives or renames them.
        cols.Add(New ReferenceColumn("Expr1", "Text", "15"))
        cols.Add(New ReferenceColumn("CategorySales", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Current Product List
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Current Product List")
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Customers
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Customers")
        cols.Add(New ReferenceColumn("CustomerID", "Text", "5"))
        cols.Add(New ReferenceColumn("CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("ContactName", "Text", "30"))
        cols.Add(New ReferenceColumn("EmailAddress", "Text", "255"))
        cols.Add(New ReferenceColumn("ContactTitle", "Text", "30"))
        cols.Add(New ReferenceColumn("Address", "Text", "60"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Region", "Text", "15"))
        cols.Add(New ReferenceColumn("PostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        cols.Add(New ReferenceColumn("Phone", "Text", "24"))
        cols.Add(New ReferenceColumn("Fax", "Text", "24"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Invoices
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Invoices")
        cols.Add(New ReferenceColumn("ShipName", "Text", "40"))
        cols.Add(New ReferenceColumn("ShipAddress", "Text", "60"))
        cols.Add(New ReferenceColumn("ShipCity", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipRegion", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipPostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("ShipCountry", "Text", "15"))
        cols.Add(New ReferenceColumn("CustomerID", "Text", "5"))
        ' This table has two CompanyName columns, so each carries its source table as a dotted
        ' prefix (Customers. here, Shippers. below). That keeps the two names distinct within this
        ' column list.
        cols.Add(New ReferenceColumn("Customers.CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("Address", "Text", "60"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Region", "Text", "15"))
        cols.Add(New ReferenceColumn("PostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        cols.Add(New ReferenceColumn("Salesperson", "Text", "255"))
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        ' Date/Time columns pass an empty third string, unlike every other type in this file.
        cols.Add(New ReferenceColumn("OrderDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("RequiredDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("ShippedDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("Shippers.CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("Quantity", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discount", "Single", "7"))
        cols.Add(New ReferenceColumn("ExtendedPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("Freight", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Order Details
        cols = New List(Of ReferenceColumn)
        ' Order Details and Order Details Extended share OrderID, ProductID, UnitPrice, Quantity
        ' and Discount, in that order. This one ends with Amount, while the extended one inserts
        ' ProductName after ProductID and ends with ExtendedPrice.
        tbl = New ReferenceTable("Order Details")
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("Quantity", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discount", "Single", "7"))
        cols.Add(New ReferenceColumn("Amount", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Order Details Extended
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Order Details Extended")
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("Quantity", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discount", "Single", "7"))
        cols.Add(New ReferenceColumn("ExtendedPrice", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Order Subtotals
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Order Subtotals")
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("Subtotal", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Orders
        cols = New List(Of ReferenceColumn)
        ' Orders has 18 columns. Its first 14, OrderID through ShipCountry, are repeated in the
        ' same order at the start of Orders Qry below.
        tbl = New ReferenceTable("Orders")
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CustomerID", "Text", "5"))
        cols.Add(New ReferenceColumn("SalesRepID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("OrderDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("RequiredDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("ShippedDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("ShipVia", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("Freight", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("ShipName", "Text", "40"))
        cols.Add(New ReferenceColumn("ShipAddress", "Text", "60"))
        cols.Add(New ReferenceColumn("ShipCity", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipRegion", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipPostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("ShipCountry", "Text", "15"))
        cols.Add(New ReferenceColumn("CreatedBy", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CreatedOn", "Date/Time", ""))
        cols.Add(New ReferenceColumn("UpdatedBy", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("UpdatedOn", "Date/Time", ""))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Orders Qry
        cols = New List(Of ReferenceColumn)
        ' Orders Qry repeats the first 14 Orders columns. In place of CreatedBy, CreatedOn,
        ' UpdatedBy and UpdatedOn it adds six customer columns: CompanyName, Address, City,
        ' Region, PostalCode and Country.
        tbl = New ReferenceTable("Orders Qry")
        cols.Add(New ReferenceColumn("OrderID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CustomerID", "Text", "5"))
        cols.Add(New ReferenceColumn("SalesRepID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("OrderDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("RequiredDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("ShippedDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("ShipVia", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("Freight", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("ShipName", "Text", "40"))
        cols.Add(New ReferenceColumn("ShipAddress", "Text", "60"))
        cols.Add(New ReferenceColumn("ShipCity", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipRegion", "Text", "15"))
        cols.Add(New ReferenceColumn("ShipPostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("ShipCountry", "Text", "15"))
        cols.Add(New ReferenceColumn("CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("Address", "Text", "60"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Region", "Text", "15"))
        cols.Add(New ReferenceColumn("PostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Product Sales for 2011
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Product Sales for 2011")
        cols.Add(New ReferenceColumn("CategoryName", "Text", "15"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("ProductSales", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("ShippedQuarter", "Text", "255"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Products
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Products")
        cols.Add(New ReferenceColumn("ProductID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("SupplierID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CategoryID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("QuantityPerUnit", "Text", "20"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        cols.Add(New ReferenceColumn("UnitsInStock", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("UnitsOnOrder", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("ReorderLevel", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discontinued", "Yes/No", "2"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Products Above Average Price
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Products Above Average Price")
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Products by Category
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Products by Category")
        cols.Add(New ReferenceColumn("CategoryName", "Text", "15"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("QuantityPerUnit", "Text", "20"))
        cols.Add(New ReferenceColumn("UnitsInStock", "Integer", "5.0"))
        cols.Add(New ReferenceColumn("Discontinued", "Yes/No", "2"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Quarterly Orders for 2011
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Quarterly Orders for 2011")
        cols.Add(New ReferenceColumn("CustomerID", "Text", "5"))
        cols.Add(New ReferenceColumn("CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Roles
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Roles")
        cols.Add(New ReferenceColumn("RoleId", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("RoleName", "Text", "255"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Sales by Category for 2011
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Sales by Category for 2011")
        cols.Add(New ReferenceColumn("CategoryID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CategoryName", "Text", "15"))
        cols.Add(New ReferenceColumn("ProductName", "Text", "40"))
        cols.Add(New ReferenceColumn("ProductSales", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' SalesRep
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("SalesRep")
        cols.Add(New ReferenceColumn("SalesRepID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("LastName", "Text", "20"))
        cols.Add(New ReferenceColumn("FirstName", "Text", "10"))
        cols.Add(New ReferenceColumn("Title", "Text", "30"))
        cols.Add(New ReferenceColumn("EmailAddress", "Text", "255"))
        cols.Add(New ReferenceColumn("BirthDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("HireDate", "Date/Time", ""))
        cols.Add(New ReferenceColumn("Address", "Text", "60"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Region", "Text", "15"))
        cols.Add(New ReferenceColumn("PostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        cols.Add(New ReferenceColumn("HomePhone", "Text", "24"))
        cols.Add(New ReferenceColumn("Extension", "Text", "4"))
        cols.Add(New ReferenceColumn("ReportsTo", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("Password", "Text", "255"))
        cols.Add(New ReferenceColumn("Photo", "Ole Object", "1073741824"))
        cols.Add(New ReferenceColumn("Notes", "Memo", "64000"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' SalesRepRoles
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("SalesRepRoles")
        ' Names keep their own casing. This table uses SalesRepId and RoleId, while SalesRep uses
        ' SalesRepID.
        cols.Add(New ReferenceColumn("SalesRepId", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("RoleId", "Long Integer", "10.0"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Shippers
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Shippers")
        cols.Add(New ReferenceColumn("ShipperID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("Phone", "Text", "24"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Suppliers
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Suppliers")
        cols.Add(New ReferenceColumn("SupplierID", "Long Integer", "10.0"))
        cols.Add(New ReferenceColumn("CompanyName", "Text", "40"))
        cols.Add(New ReferenceColumn("ContactName", "Text", "30"))
        cols.Add(New ReferenceColumn("ContactTitle", "Text", "30"))
        cols.Add(New ReferenceColumn("Address", "Text", "60"))
        cols.Add(New ReferenceColumn("City", "Text", "15"))
        cols.Add(New ReferenceColumn("Region", "Text", "15"))
        cols.Add(New ReferenceColumn("PostalCode", "Text", "10"))
        cols.Add(New ReferenceColumn("Country", "Text", "15"))
        cols.Add(New ReferenceColumn("Phone", "Text", "24"))
        cols.Add(New ReferenceColumn("Fax", "Text", "24"))
        cols.Add(New ReferenceColumn("HomePage", "Memo", "64000"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Ten Most Expensive Products
        cols = New List(Of ReferenceColumn)
        ' The first column is named after the table rather than ProductName, but it has the same
        ' Text type and 40 that ProductName has in the other tables.
        tbl = New ReferenceTable("Ten Most Expensive Products")
        cols.Add(New ReferenceColumn("TenMostExpensiveProducts", "Text", "40"))
        cols.Add(New ReferenceColumn("UnitPrice", "Currency", "19.4"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' DBTables is assigned once, after all 23 tables are built, so this constructor never sets
        ' it to a partly filled list. Tables stay in the order they were added, which is ordinal
        ' order of their names. For example, Order Subtotals comes before Orders because a space
        ' sorts before s, and Sales by Category for 2011 comes before SalesRep for the same
        ' reason.
        DBTables = tables

        Dim colList As New System.Collections.Generic.List(Of String)
        ' New String(11) declares an array with upper bound 11, so it holds exactly 12 elements,
        ' and the initializer must supply exactly 12 strings. Adding or removing an entry means
        ' changing the 11 as well. Each entry is a table name, a dot, then either a number or a
        ' column name. Nothing here checks the entries against DBTables, and some, such as
        ' SalesRep.Latitude, name columns not listed above.
        colList.AddRange(New String(11) {"Alphabetical List of Products.1", "Alphabetical List of Products.Photo", "SalesRep.2", "SalesRep.Latitude", "SalesRep.Longitude", "Order Details Extended.4", "Order Details Extended.Photo", "Order Details Extended.Amount", "Order Details Extended.CustomerID", "Order Details Extended.OrderDate", "Products.1", "Products.Photo"})
        ' DBMore is set last, after DBTables. The list is built locally first and assigned whole.
        DBMore = colList
    End Sub

End Class
End Namespace
