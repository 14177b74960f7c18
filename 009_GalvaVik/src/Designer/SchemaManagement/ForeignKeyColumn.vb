' Holds four settable strings describing a column: an internal name, a name, its owning table's
' name and a display text. It also compares two columns by table name and column name only. The
' comparison ignores case by upper-casing with the invariant culture, so InternalName and
' DisplayAs never change the result.
Namespace Designer.SchemaManagement
    ' This class represents a Column and also has the table to 
    ' which the column belongs (ParentName)
    Friend Class ForeignKeyColumn
        Friend Sub New(ByVal internalName As String, ByVal name As String, _
            ByVal parentName As String, ByVal displayAs As String)
            Me.InternalName = internalName
            Me.Name = name
            Me.ParentName = parentName
            Me.DisplayAs = displayAs
        End Sub

        ''' <summary>
        ''' This overloads Object.Equals rather than overriding it, so calls typed as Object still
        ''' compare references. A Nothing argument, or a Nothing ParentName or Name, throws
        ''' NullReferenceException. For example, "Orders"/"orderId" equals "ORDERS"/"ORDERID".
        ''' </summary>
        Friend Overloads Function Equals(ByVal fkCol As ForeignKeyColumn) As Boolean
            Dim pName1 As String = Me.ParentName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Dim pName2 As String = fkCol.ParentName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            ' A table mismatch returns False before the column names are upper-cased.
            If Not (pName1.Equals(pName2)) Then Return False

            Dim cName1 As String = Me.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Dim cName2 As String = fkCol.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

            Return (cName1.Equals(cName2))
        End Function

        Dim _InternalName As String
        Friend Property InternalName() As String
            Get
                Return _InternalName
            End Get
            Set(ByVal Value As String)
                _InternalName = Value
            End Set
        End Property

        Dim _Name As String
        Friend Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Dim _ParentName As String
        Friend Property ParentName() As String
            Get
                Return _ParentName
            End Get
            Set(ByVal Value As String)
                _ParentName = Value
            End Set
        End Property

        Dim _DisplayAs As String
        Friend Property DisplayAs() As String
            Get
                Return _DisplayAs
            End Get
            Set(ByVal Value As String)
                _DisplayAs = Value
            End Set
        End Property

    End Class
End Namespace
