' Holds the key list, foreign key data, and table and field names for the VFK control in public
' fields, filled once by the constructor. A display name is derived from TableName on request.
Imports GalvaVik.DesignerUI.TableProperties.TabUtils

Namespace DesignerUI.Dialogs
''' <summary>
''' This exists solely for VFK control.
''' </summary>
Friend Class VFKDialogInfo
    Friend KeysInfo As ArrayList
    Friend Fk As FKInfo
    Friend Fki As FKFieldInfo
    Friend ConnectionName As String
    Friend TableName As String
    Friend TableOwner As String
    Friend UniqueFieldName As String
    Friend FieldName As String

    ''' <summary>
    ''' ByRef arguments are only read, so later reassigning these fields leaves the caller's
    ''' variables unchanged.
    ''' </summary>
    Friend Sub New(ByRef keysInfo As ArrayList, ByRef fk As FKInfo, ByRef fki As FKFieldInfo, ByVal connectionName As String, _
                    ByVal tableName As String, ByVal tableOwner As String, ByVal uniqueFieldName As String, ByVal fieldName As String)
        Me.KeysInfo = keysInfo
        Me.Fk = fk
        Me.Fki = fki
        Me.ConnectionName = connectionName
        Me.TableName = tableName
        Me.TableOwner = tableOwner
        Me.UniqueFieldName = uniqueFieldName
        Me.FieldName = fieldName
    End Sub

	''' <summary>
	''' Computed on each read, so it follows any later change to the TableName field.
	''' </summary>
	Friend ReadOnly Property TableDisplayName() As String
		Get
			Return GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(TableName, False)
        End Get
    End Property
End Class
End Namespace
