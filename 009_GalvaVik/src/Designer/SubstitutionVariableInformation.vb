Namespace Designer
    ''' <summary>
    ''' The value bound to one substitution variable of a code customization: its type
    ''' (TableName, FieldName...) and value, and for database variables the server, database,
    ''' table and connection it was chosen from.
    ''' </summary>
    Friend Class SubstitutionVariableInformation
        Friend SubstitutionType As String
        Friend SubstitutionValue As String
        Friend ServerName As String
        Friend ServerDisplayName As String
        Friend DatabaseName As String
        Friend DatabaseConnectionName As String
        Friend TableName As String
        Friend Connection As BaseClasses.Configuration.DatabaseConnection

        Friend Sub New(ByVal substitutionType As String, ByVal substitutionValue As String)
            Me.SubstitutionType = substitutionType
            Me.SubstitutionValue = substitutionValue
        End Sub
    End Class
End Namespace
