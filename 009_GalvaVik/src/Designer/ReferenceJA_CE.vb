' Describes the nine tables of the database file named in the base constructor call, using the
' same per-table steps as RefSW: new column list, new table, columns added in order, list
' attached, table appended. Once all tables are built, the list goes to DBTables, and a separate
' list of dotted strings goes to DBMore.
Namespace Designer

Friend Class ReferenceJA_CE
    Inherits ReferenceDB

    Friend Sub New()
        ' Only the file name goes to the base constructor. DBTables and DBMore are set here
        ' afterwards.
        MyBase.New("JobApplication.sdf")
        Dim tbl As ReferenceTable
        Dim cols As List(Of ReferenceColumn)
        Dim tables As New List(Of ReferenceTable)

        ' Applications
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Applications")
        ' Type strings here use a different vocabulary from RefSW (int, nvarchar, datetime, float,
        ' ntext). The third string again follows the type: int is always 10.0, datetime is always
        ' empty, float is 53 and ntext is 536870911. nvarchar varies per column, for example 50
        ' for FirstName and 15 for SSN.
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("FirstName", "nvarchar", "50"))
        cols.Add(New ReferenceColumn("LastName", "nvarchar", "50"))
        cols.Add(New ReferenceColumn("Address", "nvarchar", "50"))
        cols.Add(New ReferenceColumn("City", "nvarchar", "50"))
        cols.Add(New ReferenceColumn("State", "nvarchar", "20"))
        cols.Add(New ReferenceColumn("ZIP", "nvarchar", "20"))
        cols.Add(New ReferenceColumn("EmailAddress", "nvarchar", "100"))
        cols.Add(New ReferenceColumn("HomePhone", "nvarchar", "20"))
        cols.Add(New ReferenceColumn("WorkPhone", "nvarchar", "20"))
        cols.Add(New ReferenceColumn("SSN", "nvarchar", "15"))
        cols.Add(New ReferenceColumn("Image", "nvarchar", "100"))
        cols.Add(New ReferenceColumn("AvaliableToStart", "datetime", ""))
        cols.Add(New ReferenceColumn("JobOpeningID", "int", "10.0"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Departments
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Departments")
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("Name", "nvarchar", "50"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Education
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Education")
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("ApplicationID", "int", "10.0"))
        cols.Add(New ReferenceColumn("SchoolName", "nvarchar", "100"))
        cols.Add(New ReferenceColumn("SchoolLocation", "nvarchar", "100"))
        cols.Add(New ReferenceColumn("AttendedFrom", "datetime", ""))
        cols.Add(New ReferenceColumn("AttendedTo", "datetime", ""))
        cols.Add(New ReferenceColumn("CreditHoursCompleted", "float", "53"))
        cols.Add(New ReferenceColumn("Graduate", "nvarchar", "1"))
        cols.Add(New ReferenceColumn("Major", "nvarchar", "50"))
        cols.Add(New ReferenceColumn("Minor", "nvarchar", "50"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' EmploymentHistory
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("EmploymentHistory")
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("ApplicantID", "int", "10.0"))
        cols.Add(New ReferenceColumn("EmployerName", "nvarchar", "40"))
        cols.Add(New ReferenceColumn("EmployerLocation", "nvarchar", "100"))
        cols.Add(New ReferenceColumn("DateStarted", "datetime", ""))
        cols.Add(New ReferenceColumn("DateLeft", "datetime", ""))
        cols.Add(New ReferenceColumn("JobTitle", "nvarchar", "40"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' JobOpenings
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("JobOpenings")
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("JobPosition", "int", "10.0"))
        cols.Add(New ReferenceColumn("OpenDate", "datetime", ""))
        cols.Add(New ReferenceColumn("ExpirationDate", "datetime", ""))
        cols.Add(New ReferenceColumn("Description", "ntext", "536870911"))
        cols.Add(New ReferenceColumn("DepartmentID", "int", "10.0"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Positions
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Positions")
        cols.Add(New ReferenceColumn("ID", "int", "10.0"))
        cols.Add(New ReferenceColumn("Title", "nvarchar", "40"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' Role
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("Role")
        cols.Add(New ReferenceColumn("RoleID", "int", "10.0"))
        cols.Add(New ReferenceColumn("RoleName", "nvarchar", "25"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' User
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("User")
        cols.Add(New ReferenceColumn("UserID", "int", "10.0"))
        cols.Add(New ReferenceColumn("Username", "nvarchar", "25"))
        cols.Add(New ReferenceColumn("Password", "nvarchar", "25"))
        cols.Add(New ReferenceColumn("Firstname", "nvarchar", "25"))
        cols.Add(New ReferenceColumn("Lastname", "nvarchar", "25"))
        cols.Add(New ReferenceColumn("Email", "nvarchar", "255"))
        cols.Add(New ReferenceColumn("Phone", "nvarchar", "20"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' UserRole
        cols = New List(Of ReferenceColumn)
        tbl = New ReferenceTable("UserRole")
        cols.Add(New ReferenceColumn("UserID", "int", "10.0"))
        cols.Add(New ReferenceColumn("RoleID", "int", "10.0"))
        tbl.TableColumns = cols
        tables.Add(tbl)

        ' DBTables is assigned after all nine tables are built. They stay in the order added,
        ' which is again ordinal name order, for example EmploymentHistory before JobOpenings and
        ' Role before User before UserRole.
        DBTables = tables

        Dim colList As New System.Collections.Generic.List(Of String)
        ' New String(9) has upper bound 9, so it holds exactly 10 elements and the initializer
        ' must list 10 strings; the bound must change whenever the entry count does. Entries use
        ' the same table, dot, suffix form as in RefSW. Some, such as Departments.Image and
        ' Applications.Photo, are not columns defined above, and nothing here cross-checks them.
        colList.AddRange(New String(9) {"Applications.1", "Applications.Photo", "Departments.1", "Departments.2", "Departments.Image", "Departments.Photo", "Positions.1", "Positions.2", "Positions.Image", "Positions.Photo"})
        DBMore = colList
    End Sub

End Class
End Namespace
