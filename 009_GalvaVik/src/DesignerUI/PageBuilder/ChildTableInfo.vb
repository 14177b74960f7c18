' Holds the binding information for a child table: a name, item and index kept by BaseDataInfo,
' plus the name of the foreign key linking it to its parent record. Creation is allowed only when
' a parent record exists and its template supports child tables.
Namespace DesignerUI.PageBuilder

#Region " Child Table data binding Info "
  Friend Class ChildTableInfo
    Inherits BaseDataInfo

#Region " Properties and fields "

    Private _foreignKeyName As String = ""
    Friend Property ForeignKeyName() As String
      Get
        Return _foreignKeyName
      End Get
      Set(ByVal Value As String)
        ' When InitializingCheck returns False, the setter leaves the old value unchanged and
        ' raises no error.
        If Not InitializingCheck("Set ForeignKeyName") Then
          Exit Property
        End If
        _foreignKeyName = Value
      End Set
    End Property

#End Region

#Region " Methods for overriding "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Can a child table be created if its parent is this record?
    ''' </summary>
    ''' <returns>Whether the record supports the creation of child tables.</returns>
    ''' -----------------------------------------------------------------------------
    Friend Overrides Function IsCreationSupported() As Boolean
      If IsNothing(ParentRecord) Then
        Return False
      End If
      Return ParentRecord.Template.AreChildTablesSupported
    End Function

#End Region

#Region " Constructor "

    Friend Sub New(ByVal name As String, ByVal foreignKeyName As String, _
    ByRef item As HTMLEditor.BaseItem, ByVal index As Long)

      MyBase.New(name, item, index)
      ' Set through the field so the constructor skips the setter's InitializingCheck.
      Me._foreignKeyName = foreignKeyName

    End Sub

#End Region

  End Class
#End Region

End Namespace
