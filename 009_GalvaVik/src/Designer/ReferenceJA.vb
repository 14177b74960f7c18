' Builds a fixed description of the tables and columns for the database file "JobApplication.mdb"
' and hands it to the ReferenceDB base class. The constructor does all the work. It creates one
' ReferenceColumn per field and groups the columns into one ReferenceTable per table. It then
' collects nine tables into a single list, which is assigned to DBTables. After that, a list of
' "Table.suffix" strings is assigned to DBMore. Nothing is read from disk here, and every name,
' type label and size is a literal, so changing the described schema means editing these calls.
Namespace Designer
    ''' <summary>
    ''' Declares no fields of its own; all state it sets lives in the inherited DBTables and DBMore
    ''' members.
    ''' </summary>
    Friend Class ReferenceJA
        Inherits ReferenceDB

        Friend Sub New()
            ' The file name goes first because Visual Basic requires the base constructor call to
            ' be the first statement; everything below fills members exposed by the base class.
            MyBase.New("JobApplication.mdb")

            ' Tables are added in declaration order, so DBTables lists Applications first and
            ' UserRole last.
            Dim listOfAllTables As New List(Of ReferenceTable)
            ' This list is re-created with New before each table rather than cleared, so each
            ' ReferenceTable is handed its own list instance.
            Dim listOfAllColumns As List(Of ReferenceColumn)
            Dim oneReferenceTable As ReferenceTable


            '\\ Table Applications
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("Applications")
            ' Each column is given as a name, a type label and a third string; Long Integer
            ' columns pass "10.0", and Text columns pass their length, for example "50" for
            ' FirstName.
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("FirstName", "Text", "50"))
            listOfAllColumns.Add(New ReferenceColumn("LastName", "Text", "50"))
            listOfAllColumns.Add(New ReferenceColumn("Address", "Text", "50"))
            listOfAllColumns.Add(New ReferenceColumn("City", "Text", "50"))
            listOfAllColumns.Add(New ReferenceColumn("State", "Text", "20"))
            listOfAllColumns.Add(New ReferenceColumn("ZIP", "Text", "20"))
            listOfAllColumns.Add(New ReferenceColumn("EmailAddress", "Text", "100"))
            listOfAllColumns.Add(New ReferenceColumn("HomePhone", "Text", "20"))
            listOfAllColumns.Add(New ReferenceColumn("WorkPhone", "Text", "20"))
            listOfAllColumns.Add(New ReferenceColumn("SSN", "Text", "15"))
            listOfAllColumns.Add(New ReferenceColumn("Image", "Text", "100"))
            ' Date/Time columns always pass an empty string as the third value in this file.
            listOfAllColumns.Add(New ReferenceColumn("AvaliableToStart", "Date/Time", ""))
            listOfAllColumns.Add(New ReferenceColumn("JobOpeningID", "Long Integer", "10.0"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table Departments
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("Departments")
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("Name", "Text", "50"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table Education
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("Education")
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            ' Education has ApplicationID, while EmploymentHistory below has ApplicantID; the two
            ' spellings differ, and each is used as written.
            listOfAllColumns.Add(New ReferenceColumn("ApplicationID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("SchoolName", "Text", "100"))
            listOfAllColumns.Add(New ReferenceColumn("SchoolLocation", "Text", "100"))
            listOfAllColumns.Add(New ReferenceColumn("AttendedFrom", "Date/Time", ""))
            listOfAllColumns.Add(New ReferenceColumn("AttendedTo", "Date/Time", ""))
            ' CreditHoursCompleted is the only Double column, and it still passes a size string of
            ' "15".
            listOfAllColumns.Add(New ReferenceColumn("CreditHoursCompleted", "Double", "15"))
            ' Graduate is described as a one-character Text column rather than a yes/no type.
            listOfAllColumns.Add(New ReferenceColumn("Graduate", "Text", "1"))
            listOfAllColumns.Add(New ReferenceColumn("Major", "Text", "50"))
            listOfAllColumns.Add(New ReferenceColumn("Minor", "Text", "50"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table EmploymentHistory
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("EmploymentHistory")
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("ApplicantID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("EmployerName", "Text", "40"))
            listOfAllColumns.Add(New ReferenceColumn("EmployerLocation", "Text", "100"))
            listOfAllColumns.Add(New ReferenceColumn("DateStarted", "Date/Time", ""))
            listOfAllColumns.Add(New ReferenceColumn("DateLeft", "Date/Time", ""))
            listOfAllColumns.Add(New ReferenceColumn("JobTitle", "Text", "40"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table JobOpenings
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("JobOpenings")
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("JobPosition", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("OpenDate", "Date/Time", ""))
            listOfAllColumns.Add(New ReferenceColumn("ExpirationDate", "Date/Time", ""))
            ' Description is the only Memo column, with "64000" as its third value.
            listOfAllColumns.Add(New ReferenceColumn("Description", "Memo", "64000"))
            listOfAllColumns.Add(New ReferenceColumn("DepartmentID", "Long Integer", "10.0"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table Positions
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("Positions")
            listOfAllColumns.Add(New ReferenceColumn("ID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("Title", "Text", "40"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table Role
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("Role")
            ' Role and User name their first columns RoleID and UserID instead of ID as the other
            ' tables do; UserRole below reuses exactly those two column names.
            listOfAllColumns.Add(New ReferenceColumn("RoleID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("RoleName", "Text", "25"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table User
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("User")
            listOfAllColumns.Add(New ReferenceColumn("UserID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("Username", "Text", "25"))
            listOfAllColumns.Add(New ReferenceColumn("Password", "Text", "25"))
            listOfAllColumns.Add(New ReferenceColumn("Firstname", "Text", "25"))
            listOfAllColumns.Add(New ReferenceColumn("Lastname", "Text", "25"))
            ' Email allows 255 characters, the widest Text column in this file.
            listOfAllColumns.Add(New ReferenceColumn("Email", "Text", "255"))
            listOfAllColumns.Add(New ReferenceColumn("Phone", "Text", "20"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            '\\ Table UserRole
            listOfAllColumns = New List(Of ReferenceColumn)()
            oneReferenceTable = New ReferenceTable("UserRole")
            listOfAllColumns.Add(New ReferenceColumn("UserID", "Long Integer", "10.0"))
            listOfAllColumns.Add(New ReferenceColumn("RoleID", "Long Integer", "10.0"))
            oneReferenceTable.TableColumns = listOfAllColumns
            listOfAllTables.Add(oneReferenceTable)

            ' DBTables is assigned only after all nine tables are built, so it never receives a
            ' partly filled list from this constructor.
            DBTables = listOfAllTables

            ' Each entry is a table name, a dot, and either a number or a word such as Photo or
            ' Image; only Applications, Departments and Positions appear.
            Dim allPrimaryKeys As New List(Of String)

            ' Set primary keys for Human Resources
            allPrimaryKeys.AddRange(New String() _
                            {"Applications.1", _
                            "Applications.Photo", _
                            "Departments.1", _
                            "Departments.2", _
                            "Departments.Image", _
                            "Departments.Photo", _
                            "Positions.1", _
                            "Positions.2", _
                            "Positions.Image", _
                            "Positions.Photo"})

            ' DBMore is set last, after DBTables; its strings name tables with the same spelling
            ' used in the ReferenceTable constructors above.
            DBMore = allPrimaryKeys
        End Sub


    End Class 'ReferenceJA
End Namespace
