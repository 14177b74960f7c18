' Builds a DataTable listing the page folders and component definition files under the application
' directory, walking valid page folders recursively. BuildComponentTable creates the columns, then
' ProcessFolder and ProcessFile add rows. There is one row per accepted folder, one per XML file
' that passes ComponentDefinition.IsFileOK, and one per XML file that fails it. The Parent column
' holds "root" for top-level entries and the containing folder's full path below that, except that
' CDF rows record the CDF's own directory. LayoutFileNameExists searches the finished table by
' file name.
Option Strict On
Imports System.IO
Imports GalvaVik.Designer.CodeGenerator
Imports System.Data
Imports GalvaVik.Designer.Cdf

Namespace Designer
    Friend Class ComponentTable
        Friend Const IDColumnName As String = "ID"
        Friend Const TypeColumnName As String = "Type"
        Friend Const ParentColumnName As String = "Parent"
        Friend Const TemplatePathColumnName As String = "TemplatePath"
        Friend Const CDFPathColumnName As String = "CDFPath"
        Friend Const DescriptionColumnName As String = "Description"
        Friend Const ComponentNameColumnName As String = "Name"

        Friend Const IsValidColumnName As String = "IsValid"
        Friend Const InvalidLayoutErrorMessageColumnName As String = "InvalidLayoutErrorMessage"

        Friend Shared Function BuildComponentTable() As DataTable
            Dim result As New DataTable

            InitializeComponentTable(result)
            Dim parent As DirectoryInfo = New DirectoryInfo(SharedUtils.GetApplicationDirectory)
            Dim fileList() As FileSystemInfo = parent.GetFileSystemInfos

            For Each f As FileSystemInfo In fileList
                If TypeOf f Is DirectoryInfo Then
                    ProcessFolder(result, DirectCast(f, DirectoryInfo), "root")
                Else
                    ProcessFile(result, DirectCast(f, FileInfo), "root")
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Skips files with the hidden, system, temporary or offline attribute and ignores
        ''' everything but .xml. A CDF that passes IsFileOK goes through AddComponentsFromCDF. One
        ''' that fails still gets a row with no type and its full path in TemplatePath.
        ''' </summary>
        Private Shared Sub ProcessFile(ByRef compTab As DataTable, ByVal fileInf As FileInfo, ByVal parent As String)
            Dim DirectoryName As String = fileInf.DirectoryName
            If Not IsNothing(fileInf) Then
                If CBool(CInt(fileInf.Attributes) And (CInt(FileAttributes.Hidden Or FileAttributes.System Or FileAttributes.Temporary Or FileAttributes.Offline))) Then
                    Exit Sub
                End If
            End If
            If fileInf.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) = ".xml" Then

                If ComponentDefinition.IsFileOK(fileInf) Then
                    AddComponentsFromCDF(compTab, fileInf)
                Else
                    AddComponentTableRow(compTab, parent, "", fileInf.FullName, "", "", "", True, "")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Skips folders with the excluded attributes and _vti_cnf folders in any letter case. A
        ''' valid page folder adds a "(folder)" row with its short name as TemplatePath, then
        ''' processes its children with the folder's full path as their parent.
        ''' </summary>
        Private Shared Sub ProcessFolder(ByRef compTab As DataTable, ByVal folder As DirectoryInfo, ByVal parent As String)
            If Not IsNothing(folder) Then
                If CBool(CInt(folder.Attributes) And (CInt(FileAttributes.Hidden Or FileAttributes.System Or FileAttributes.Temporary Or FileAttributes.Offline))) Then
                    Exit Sub
                End If
                If BaseClasses.Utils.StringUtils.InvariantLCase(folder.Name) = BaseClasses.Utils.StringUtils.InvariantLCase("_vti_cnf") Then
                    Exit Sub
                End If
            End If
            If CommonUtils.IsValidPageDirectory(folder.Name) Then
                'add comp table row for folder
                AddComponentTableRow(compTab, parent, "(folder)", folder.Name, "", "", "", True, "")

                Dim files() As FileSystemInfo = folder.GetFileSystemInfos
                For Each fileOrFolder As FileSystemInfo In files
                    If TypeOf (fileOrFolder) Is DirectoryInfo Then
                        ProcessFolder(compTab, DirectCast(fileOrFolder, DirectoryInfo), folder.FullName)
                    Else
                        ProcessFile(compTab, DirectCast(fileOrFolder, FileInfo), folder.FullName)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Type, name and description come from the CDF's own attributes, and only the description
        ''' lookup falls back to an empty string on failure. TemplatePath is left empty, and Parent
        ''' is the CDF's directory rather than the parent passed to ProcessFile.
        ''' </summary>
        Private Shared Sub AddComponentsFromCDF(ByVal table As DataTable, ByVal CDF As FileInfo)
            Dim compDef As ComponentDefinition = CacheUtils.GetComponentDefinition(CDF.FullName)
            Dim typeName As String = compDef.GetSelfAttribute(ComponentTable.TypeColumnName, Nothing)
            Dim name As String = compDef.GetSelfAttribute(ComponentTable.ComponentNameColumnName, Nothing)
            Dim description As String
            Try
                description = compDef.GetSelfAttribute(ComponentTable.DescriptionColumnName, Nothing)
            Catch
                description = ""
            End Try
            Dim parentPath As String = CDF.Directory.FullName

            AddComponentTableRow(table, parentPath, typeName, "", CDF.FullName, description, name, True, "")
        End Sub

        Private Shared Sub InitializeComponentTable(ByVal table As DataTable)
            Dim idCol As New DataColumn(IDColumnName)
            idCol.AutoIncrement = True
            idCol.AutoIncrementSeed = 0
            idCol.AutoIncrementStep = 1

            Dim typeCol As New DataColumn(TypeColumnName)
            Dim parentCol As New DataColumn(ParentColumnName)
            Dim templatePathCol As New DataColumn(TemplatePathColumnName)
            Dim CDFPathCol As New DataColumn(CDFPathColumnName)
            Dim descCol As New DataColumn(DescriptionColumnName)
            Dim nameCol As New DataColumn(ComponentNameColumnName)
            Dim isValidCol As New DataColumn(IsValidColumnName)
            Dim InvalidLayoutErrorMessageCol As New DataColumn(InvalidLayoutErrorMessageColumnName)

            table.Columns.Add(idCol)
            table.Columns.Add(parentCol)
            table.Columns.Add(typeCol)     'type (widget, page)
            table.Columns.Add(templatePathCol)
            table.Columns.Add(CDFPathCol)
            table.Columns.Add(descCol)
            table.Columns.Add(nameCol)    'instance_name
            table.Columns.Add(isValidCol)
            table.Columns.Add(InvalidLayoutErrorMessageCol)
        End Sub

        'To enable code behind generation -Add a row for every file
        Private Shared Sub AddComponentTableRow(ByVal table As DataTable, ByVal parent As String, ByVal type As String, ByVal templatePath As String,
            ByVal CDFPath As String, ByVal Description As String, ByVal Name As String, ByVal IsValid As Boolean, ByVal ErrorMessage As String)

            ' ID is not set here because its column auto-increments from 0 in steps of 1, so rows
            ' are numbered in the order they are added. The columns are created without a data
            ' type and therefore hold strings, so an IsValid of True is stored as the text True.
            Dim row As DataRow = table.NewRow
            row(ParentColumnName) = parent
            row(TypeColumnName) = type
            row(TemplatePathColumnName) = templatePath
            row(CDFPathColumnName) = CDFPath
            row(DescriptionColumnName) = Description
            row(ComponentNameColumnName) = Name
            row(IsValidColumnName) = IsValid
            row(InvalidLayoutErrorMessageColumnName) = ErrorMessage

            table.Rows.Add(row)
        End Sub

        Private Shared Function LayoutFileNameExists(ByRef componentTable As DataTable, ByVal fInfo As FileInfo, ByRef foundFile As String) As Boolean
            Dim FileName As String = fInfo.Name

            ' Finds rows whose TemplatePath ends in a backslash followed by the file name. Single
            ' quotes are doubled for the filter syntax, so a'b.html becomes LIKE '%\a''b.html'.
            ' Only the first match is reported, through foundFile.
            Dim drs() As DataRow = componentTable.Select("templatePath LIKE '%\" & FileName.Replace("'", "''") & "'")
            If drs.Length > 0 Then
                Dim dr As DataRow = drs(0)
                foundFile = CStr(dr.Item("templatePath"))
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
