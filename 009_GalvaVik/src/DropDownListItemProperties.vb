' Represents one drop-down entry whose shown Text may be rewritten from a table unique name, while
' Value keeps the raw string. Entries are ordered by Value, so sorted lists follow the stored
' values rather than the shown text.
Imports GalvaVik.Designer
Friend Class DropDownListItemProperties
    Implements IComparable

    Private _Text As String
    Private _Value As String

    Friend Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property
    Friend Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property

    Friend Sub New(ByVal text As String, ByVal value As String)
        ' Only names that TableNamingManager recognises as table unique names become
        ' database-and-table display text; other names are shown as given.
        If TableNamingManager.IsTableUniqueName(text) Then
            Me.Text = TableNamingManager.GetDatabaseAndTableDisplayText(text)
        Else
            Me.Text = text
        End If

        Me.Value = value
    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj.GetType Is Me.GetType Then
            Dim to_comp As DropDownListItemProperties = obj
            Return Me.Value.CompareTo(to_comp.Value)
        Else
            ' An object of another type makes this entry compare as greater, so it sorts after
            ' that object.
            Return 1
        End If
    End Function

    Public Function CompareTo(ByVal obj As DropDownListItemProperties) As Integer
        Return Me.Value.CompareTo(obj.Value)
    End Function
End Class
