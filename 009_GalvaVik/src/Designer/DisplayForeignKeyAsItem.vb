' Describes one foreign key as an item the designer can list, with its name, key type, parent
' table and column, and the column used for display. The constructor fills every property, and
' DisplayName builds the label shown for the item from those values.
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer

    Friend Class DisplayForeignKeyAsItem
        Friend Property IsDisplayAs() As Boolean = False
        Friend Property ForeignKeyName() As String = ""
        Friend Property ForeignKeyType() As ForeignKey.ForeignKeyType
        Friend Property ParentTable() As String = ""
        Friend Property ParentColumn() As String = ""
        Friend Property DisplayAsColumn() As String = ""

        Friend ReadOnly Property DisplayName() As String
            Get
                ' When IsDisplayAs is True the label is qualified by the parent table, so
                ' ParentTable "Customers" and DisplayAsColumn "Name" give "Customers.Name";
                ' otherwise the table is left out and the column is wrapped in angle brackets,
                ' giving "<Name>".
                If IsDisplayAs = True Then
                    Return ParentTable & "." & DisplayAsColumn
                Else
                    Return "<" & DisplayAsColumn & ">"
                End If
            End Get
        End Property

        Friend Sub New(ByVal isDisplayAs As Boolean, _
            ByVal foreignKeyName As String, _
            ByVal foreignKeyType As ForeignKey.ForeignKeyType, _
            ByVal parentTable As String, ByVal parentColumn As String, _
            ByVal displayAsColumn As String)

            Me.IsDisplayAs = isDisplayAs
            Me.ForeignKeyType = foreignKeyType
            Me.ForeignKeyName = foreignKeyName
            Me.ParentTable = parentTable
            Me.ParentColumn = parentColumn
            Me.DisplayAsColumn = displayAsColumn
        End Sub

    End Class

End Namespace
