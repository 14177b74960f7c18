' Converts between a ComponentAttributeGroup's stored substitution variables and the hashtables
' the designer works with. GetSubstitutionBindings keys each variable by its type and name and
' maps it to database details, a file value or a plain value. GetSubstitutionFileBindings maps
' variable names to the files they point at. CreateSubstitutionVariables turns a bindings table
' and the chosen files back into variables that these readers accept.
Imports System.IO

Namespace Designer
    Namespace Cdf
        Module SubstitutionBinding
            ''' <summary>
            ''' Returns Nothing when the group has no variables; otherwise every variable is keyed
            ''' by TypeNameHashkey, and file variables whose file cannot be found are left out.
            ''' </summary>
            Friend Function GetSubstitutionBindings(ByVal cag As ComponentAttributeGroup) As Hashtable
                If cag.SubstitutionVariables Is Nothing Then
                    Return Nothing
                End If
                Dim hash As New Hashtable
                Dim type As String
                Dim hashkey As TypeNameHashkey
                For Each sv As Generated.SubstitutionsTypeVariable In cag.SubstitutionVariables
                    hashkey = New TypeNameHashkey(sv.Type, sv.Name)
                    ' The database branch applies only when both Server and Database are
                    ' non-empty; with VB's <>, Nothing counts as empty, so Server "s1" with an
                    ' empty Database falls through to the type checks.
                    If sv.Server <> "" AndAlso sv.Database <> "" Then
                        Dim value As New GalvaVik.Designer.SubstitutionVariableInformation(sv.Type, sv.Value)
                        value.ServerName = sv.Server
                        value.DatabaseName = sv.Database
                        value.TableName = sv.Table
                        ' When no matching connection is found, the entry is still added, but
                        ' without Connection or ServerDisplayName.
                        Dim dbc As BaseClasses.Configuration.DatabaseConnection = GalvaVik.Designer.ApplicationFunctions.FindDatabaseConnection(sv.Server, sv.Database)
                        If Not IsNothing(dbc) Then
                            value.Connection = dbc
                            value.ServerDisplayName = dbc.DatabaseServerDisplayName
                        End If
                        hash.Add(hashkey, value)
                    ElseIf sv.Type.ToLowerInvariant() = "file" Then
                        Dim strFileValue As String = ""
                        ' Existence is tested on Filevalue, then on Value resolved against the
                        ' application path; in either case the stored entry is Value.
                        If File.Exists(sv.Filevalue) Then
                            strFileValue = sv.Value
                        Else
                            Dim rootPath As String = GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", "")
                            Dim relPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(rootPath, sv.Value)
                            If File.Exists(relPath) Then
                                strFileValue = sv.Value
                            End If
                        End If
                        If strFileValue <> "" Then
                            hash.Add(hashkey, strFileValue)
                        End If
                    Else
                        ' Any other variable maps straight to its Value string.
                        type = sv.Value
                        hash.Add(hashkey, type)
                    End If
                Next
                Return hash
            End Function

            ''' <summary>
            ''' Keys are plain variable names, not type and name, so names must be distinct here,
            ''' because Hashtable.Add throws on a repeated key. Only variables with a non-empty
            ''' Filevalue are considered.
            ''' </summary>
            Friend Function GetSubstitutionFileBindings(ByVal cag As ComponentAttributeGroup) As Hashtable
                If cag.SubstitutionVariables Is Nothing Then
                    Return Nothing
                End If

                Dim hash As New Hashtable
                Dim fileInfo As FileInfo
                Dim fileValue As String
                Dim name As String
                For Each sv As Generated.SubstitutionsTypeVariable In cag.SubstitutionVariables
                    name = sv.Name
                    fileValue = sv.Filevalue
                    If Not IsNothing(fileValue) AndAlso fileValue <> "" Then
                        fileInfo = New FileInfo(fileValue)
                        If fileInfo.Exists Then
                            hash.Add(name, fileInfo)
                        Else
                            ' When Filevalue is not an existing file, Value resolved against the
                            ' application path is tried, and the variable is skipped if neither
                            ' exists.
                            Dim rootPath As String = GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", "")
                            Dim relPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(rootPath, sv.Value)
                            If File.Exists(relPath) Then
                                fileInfo = New FileInfo(relPath)
                                hash.Add(name, fileInfo)
                            End If
                        End If
                    End If
                Next
                Return hash
            End Function

            ''' <summary>
            ''' The variables to store for the bindings (as GetSubstitutionBindings reads them back):
            ''' database values with their server, database and table, file values with the full
            ''' path of the file chosen for the variable in selectedFiles. Unbound variables are
            ''' left out; Nothing gives Nothing.
            ''' </summary>
            <System.Runtime.CompilerServices.Extension()> _
            Friend Function CreateSubstitutionVariables(ByVal cag As ComponentAttributeGroup, ByVal bindings As Hashtable, ByVal selectedFiles As Hashtable) As Generated.SubstitutionsTypeVariable()
                If bindings Is Nothing Then
                    Return Nothing
                End If
                Dim variables As New List(Of Generated.SubstitutionsTypeVariable)
                ' The output follows the Hashtable's enumeration order, which is not the order in
                ' which bindings were added.
                For Each binding As DictionaryEntry In bindings
                    If binding.Value Is Nothing Then
                        Continue For
                    End If
                    ' Keys must be TypeNameHashkey; any other key type makes CType throw.
                    Dim hashkey As TypeNameHashkey = CType(binding.Key, TypeNameHashkey)
                    Dim sv As New Generated.SubstitutionsTypeVariable()
                    sv.Name = hashkey.Name
                    sv.Type = hashkey.Type
                    ' TryCast separates database bindings, which keep server, database and table,
                    ' from plain values, which are stored through ToString.
                    Dim info As GalvaVik.Designer.SubstitutionVariableInformation = TryCast(binding.Value, GalvaVik.Designer.SubstitutionVariableInformation)
                    If Not IsNothing(info) Then
                        sv.Value = info.SubstitutionValue
                        sv.Server = info.ServerName
                        sv.Database = info.DatabaseName
                        sv.Table = info.TableName
                    Else
                        sv.Value = binding.Value.ToString()
                        ' The Hashtable indexer gives Nothing for a missing name, so the TypeOf
                        ' test fails and Filevalue is left unset.
                        If Not IsNothing(selectedFiles) AndAlso TypeOf selectedFiles(hashkey.Name) Is FileInfo Then
                            sv.Filevalue = CType(selectedFiles(hashkey.Name), FileInfo).FullName
                        End If
                    End If
                    variables.Add(sv)
                Next
                Return variables.ToArray()
            End Function
        End Module
    End Namespace
End Namespace
