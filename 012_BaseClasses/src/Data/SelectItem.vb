' Models one entry of a SQL SELECT list as a small expression tree. An entry is one of four kinds:
' a whole table (AllColumns), a single column, an aggregate wrapping one child item, or an
' arithmetic operator joining two child items. Each constructor accepts only the kinds and
' operators that fit its shape and throws otherwise. The string overloads turn text into an
' operator through the nested OperationDefinition before the same checks run. ItemTypeDefinition
' maps kinds to and from text. GetAllSelectedTables walks the finished tree and gathers the names
' of the tables its columns come from.
Namespace Data

    ''' <summary>
    ''' Represents an element in the SELECT list of a SQL statement.
    ''' </summary>
    Public Class SelectItem

        ''' <summary>
        ''' The three AllColumns constructors accept only ItemType.AllColumns and differ only in
        ''' which of asClause and tableAlias default to "". Column, LeftItem and RightItem stay
        ''' Nothing, so the item stands for every column of the table.
        ''' </summary>
        Public Sub New(ByVal type As ItemType, ByVal table As BaseTable, ByVal asClause As String, ByVal tableAlias As String)
            If type = ItemType.AllColumns Then
                Me._As = asClause
                Me._Column = Nothing
                Me._LeftItem = Nothing
                Me._Type = ItemType.AllColumns
                Me._RightItem = Nothing
                Me._TableInstance = table
                Me._TableAlias = tableAlias
            Else
                ' Any other ItemType is rejected here, because a column or operation item needs
                ' data that these overloads do not take.
                Throw New Exception("Invalid ItemType passed to SelectItem constructor.")
            End If
        End Sub

        Public Sub New(ByVal type As ItemType, ByVal table As BaseTable, ByVal asClause As String)
            If type = ItemType.AllColumns Then
                Me._As = asClause
                Me._Column = Nothing
                Me._LeftItem = Nothing
                Me._Type = ItemType.AllColumns
                Me._RightItem = Nothing
                Me._TableInstance = table
                Me._TableAlias = ""
            Else
                Throw New Exception("Invalid ItemType passed to SelectItem constructor.")
            End If
        End Sub

        Public Sub New(ByVal type As ItemType, ByVal table As BaseTable)
            If type = ItemType.AllColumns Then
                Me._As = ""
                Me._Column = Nothing
                Me._LeftItem = Nothing
                Me._Type = ItemType.AllColumns
                Me._RightItem = Nothing
                Me._TableInstance = table
                Me._TableAlias = ""
            Else
                Throw New Exception("Invalid ItemType passed to SelectItem constructor.")
            End If
        End Sub

        ''' <summary>
        ''' A column item needs no ItemType argument, since this overload always produces
        ''' ItemType.Column. LeftItem, RightItem and the operator keep their defaults.
        ''' </summary>
        Public Sub New(ByVal col As BaseColumn, ByVal table As BaseTable, ByVal setDistinct As Boolean, Optional ByVal asClause As String = "", Optional ByVal tableAlias As String = "")
            Me._Type = ItemType.Column
            ' The distinct flag is set on the object returned by Clone, not on the col argument.
            Me._Column = DirectCast(col.Clone(), BaseColumn)
            Me._Column.SetDistinct = setDistinct
            Me._TableAlias = tableAlias
            Me._As = asClause
            Me._TableInstance = table
        End Sub

        ''' <summary>
        ''' Unary form: only the five aggregates are accepted, and the wrapped item becomes LeftItem
        ''' with RightItem left Nothing. TableInstance is not set, so it stays Nothing for operation
        ''' items.
        ''' </summary>
        Public Sub New(ByVal op As Operation, ByVal item As SelectItem, Optional ByVal asClause As String = "")
            Select Case op
                Case Operation.SUM, Operation.AVG, Operation.MIN, Operation.MAX, Operation.COUNT
                    Me._Type = ItemType.Operation
                    Me._LeftItem = item
                    Me._Operation = op
                    Me._As = asClause
                Case Else
                    ' Passing an arithmetic operator here throws; those need the two-item
                    ' overload.
                    Throw New Exception("Invalid operation passed to SelectItem constructor. Use overloaded constructor for Binary operation.")
            End Select
        End Sub

        Public Sub New(ByVal op As String, ByVal item As SelectItem, Optional ByVal asClause As String = "")
            ' The text is parsed first and the enum overload then checks it, so "sum" builds a SUM
            ' item, while "*" parses to PRODUCT and is then rejected as not unary.
            Me.New(OperationDefinition.GetOperation(op), item, asClause)
        End Sub

        Public Sub New(ByVal op As Operation, ByVal lItem As SelectItem, ByVal rItem As SelectItem, _
                       Optional ByVal asClause As String = "")
            Select Case op
                ' Binary form accepts only the four arithmetic operators and stores the two
                ' operands as LeftItem and RightItem, e.g. PRODUCT with a price column and a
                ' quantity column.
                Case Operation.PRODUCT, Operation.MINUS, Operation.PLUS, Operation.DIVIDE
                    Me._Type = ItemType.Operation
                    Me._LeftItem = lItem
                    Me._RightItem = rItem
                    Me._Operation = op
                    Me._As = asClause
                Case Else
                    Throw New Exception("Invalid operation passed to SelectItem constructor. Use overloaded constructor for Unary operation.")
            End Select
        End Sub

        Public Sub New(ByVal op As String, ByVal lItem As SelectItem, ByVal rItem As SelectItem, _
                       Optional ByVal asClause As String = "")
            ' Same parse-then-check path as the unary string overload, so "Sum" given here throws
            ' from the binary constructor.
            Me.New(OperationDefinition.GetOperation(op), lItem, rItem, asClause)
        End Sub

        ''' <summary>
        ''' Checks the same operator set as the unary constructor, so callers can pick an overload
        ''' before building an item.
        ''' </summary>
        Public Shared Function IsUnaryOperation(ByVal op As Operation) As Boolean
            Select Case op
                Case Operation.SUM, Operation.AVG, Operation.MIN, Operation.MAX, Operation.COUNT
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Only the aggregates have a SqlBuilderColumnOperation counterpart; the arithmetic
        ''' operators all map to OperationType.None.
        ''' </summary>
        Public Shared Function GetSqlBuilderOperationType(ByVal op As Operation) As SqlBuilderColumnOperation.OperationType
            Select Case op
                Case Operation.AVG
                    Return SqlBuilderColumnOperation.OperationType.Average
                Case Operation.COUNT
                    Return SqlBuilderColumnOperation.OperationType.Count
                Case Operation.MAX
                    Return SqlBuilderColumnOperation.OperationType.Max
                Case Operation.MIN
                    Return SqlBuilderColumnOperation.OperationType.Min
                Case Operation.SUM
                    Return SqlBuilderColumnOperation.OperationType.Sum
                Case Else
                    Return SqlBuilderColumnOperation.OperationType.None
            End Select
        End Function

        ''' <summary>
        ''' Holds the text form of each operator. Aggregates use their names and arithmetic uses the
        ''' SQL symbol.
        ''' </summary>
        Public Class OperationDefinition

            Public Const SUM As String = "Sum"
            Public Const AVG As String = "Avg"
            Public Const MIN As String = "Min"
            Public Const MAX As String = "Max"
            Public Const COUNT As String = "Count"
            Public Const PRODUCT As String = "*"
            Public Const MINUS As String = "-"
            Public Const PLUS As String = "+"
            Public Const DIVIDE As String = "/"
            Private _Op As String

            Public Sub New()
            End Sub

            Public Shared Function GetOperation(ByVal oper As String) As Operation
                ' Both the input and each constant are lowercased, so matching ignores case:
                ' "AVG", "avg" and "Avg" all give Operation.AVG. Anything unmatched throws,
                ' including surrounding spaces such as " Sum".
                Dim s As String = oper.ToLower()
                If s = SUM.ToLower() Then
                    Return Operation.SUM
                ElseIf s = AVG.ToLower() Then
                    Return Operation.AVG
                ElseIf s = MIN.ToLower() Then
                    Return Operation.MIN
                ElseIf s = MAX.ToLower() Then
                    Return Operation.MAX
                ElseIf s = COUNT.ToLower() Then
                    Return Operation.COUNT
                ElseIf s = PRODUCT.ToLower() Then
                    Return Operation.PRODUCT
                ElseIf s = MINUS.ToLower() Then
                    Return Operation.MINUS
                ElseIf s = PLUS.ToLower() Then
                    Return Operation.PLUS
                ElseIf s = DIVIDE.ToLower() Then
                    Return Operation.DIVIDE
                Else
                    Throw New Exception("Invalid operation string passed to GetOperation: " & oper)
                End If
            End Function

            ''' <summary>
            ''' Reverse of GetOperation, returning the constant's exact casing. A value outside the
            ''' enum, such as an integer cast, yields "".
            ''' </summary>
            Public Shared Function GetOperationString(ByVal oper As Operation) As String
                Select Case oper
                    Case SelectItem.Operation.AVG
                        Return AVG
                    Case SelectItem.Operation.COUNT
                        Return COUNT
                    Case SelectItem.Operation.DIVIDE
                        Return DIVIDE
                    Case SelectItem.Operation.MAX
                        Return MAX
                    Case SelectItem.Operation.MIN
                        Return MIN
                    Case SelectItem.Operation.SUM
                        Return SUM
                    Case SelectItem.Operation.MINUS
                        Return MINUS
                    Case SelectItem.Operation.PLUS
                        Return PLUS
                    Case SelectItem.Operation.PRODUCT
                        Return PRODUCT
                    Case Else
                        Return ""
                End Select
            End Function

            ''' <summary>
            ''' Op is plain instance storage; neither Shared method reads or writes it.
            ''' </summary>
            Public Property Op() As String
                Get
                    Return Me._Op
                End Get
                Set(ByVal value As String)
                    Me._Op = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Text names for the four item kinds, matched case-insensitively the same way as
        ''' OperationDefinition.GetOperation.
        ''' </summary>
        Public Class ItemTypeDefinition

            Public Const OPERATION As String = "Operation"
            Public Const COLUMN As String = "Column"
            Public Const QUERY As String = "Query"
            Public Const ALLCOLUMNS As String = "AllColumns"

            Public Sub New()
            End Sub

            Public Shared Function GetItemType(ByVal iT As String) As ItemType
                Dim s As String = iT.ToLower()
                If s = OPERATION.ToLower() Then
                    Return ItemType.Operation
                ElseIf s = COLUMN.ToLower() Then
                    Return ItemType.Column
                ElseIf s = QUERY.ToLower() Then
                    Return ItemType.Query
                ElseIf s = ALLCOLUMNS.ToLower() Then
                    Return ItemType.AllColumns
                Else
                    Throw New Exception("Invalid item type string passed to GetItemType: " & iT)
                End If
            End Function

            Public Shared Function GetItemTypeString(ByVal iT As ItemType) As String
                Select Case iT
                    Case ItemType.Operation
                        Return OPERATION
                    Case ItemType.Column
                        Return COLUMN
                    Case ItemType.Query
                        ' Query comes back as lowercase "query" while the other kinds keep their
                        ' constant's casing. GetItemType lowercases before comparing, so every
                        ' returned string still maps back to its kind.
                        Return QUERY.ToLower()
                    Case ItemType.AllColumns
                        Return ALLCOLUMNS
                    Case Else
                        Return String.Empty
                End Select
            End Function

        End Class

        ''' <summary>
        ''' The item kind selects which fields hold data: Column for Column, LeftItem/RightItem and
        ''' the operator for Operation, and TableInstance for AllColumns.
        ''' </summary>
        Public Enum ItemType
            Operation
            Column
            Query
            AllColumns
        End Enum

        Public Enum Operation
            SUM
            AVG
            MIN
            MAX
            COUNT
            PRODUCT
            MINUS
            PLUS
            DIVIDE
        End Enum

        ''' <summary>
        ''' Holds the type of the current SelectItem.
        ''' </summary>
        Public Property Type() As ItemType
            Get
                Return Me._Type
            End Get
            Set(ByVal value As ItemType)
                ' Changing Type does not touch the other fields, so an item whose type is switched
                ' keeps the data of its old kind.
                Me._Type = value
            End Set
        End Property
        Private _Type As ItemType

        ''' <summary>
        ''' Holds the alias to be used when table or joinion is being returned.
        ''' </summary>
        Public ReadOnly Property TableAlias() As String
            Get
                Return Me._TableAlias
            End Get
        End Property
        ''' <summary>
        ''' The initializer keeps this at "" for operation items, which no constructor gives an
        ''' alias.
        ''' </summary>
        Private _TableAlias As String = ""

        ''' <summary>
        ''' Holds a column if Type=ItemType.Column.
        ''' </summary>
        Public Property Column() As BaseColumn
            Get
                Return Me._Column
            End Get
            Set(ByVal value As BaseColumn)
                Me._Column = value
            End Set
        End Property
        Private _Column As BaseColumn

        Public ReadOnly Property TableInstance() As BaseTable
            Get
                Return Me._TableInstance
            End Get
        End Property
        Private _TableInstance As BaseTable

        ''' <summary>
        ''' Holds an operation if Type=ItemType.Operation.
        ''' </summary>
        Public ReadOnly Property GetOperation() As Operation
            Get
                Return Me._Operation
            End Get
        End Property
        ''' <summary>
        ''' Items that are not operations keep the enum default, which is the first member, SUM.
        ''' Read this only when Type is Operation.
        ''' </summary>
        Private _Operation As SelectItem.Operation

        ''' <summary>
        ''' Holds the left item of a binary operation if Type=ItemType.Operation.
        ''' </summary>
        Public ReadOnly Property LeftItem() As SelectItem
            Get
                Return Me._LeftItem
            End Get
        End Property
        Private _LeftItem As SelectItem

        ''' <summary>
        ''' Holds the right item of a binary operation if Type=ItemType.Operation.
        ''' </summary>
        Public ReadOnly Property RightItem() As SelectItem
            Get
                Return Me._RightItem
            End Get
        End Property
        Private _RightItem As SelectItem

        ''' <summary>
        ''' Holds alias clause.
        ''' </summary>
        Public ReadOnly Property [GetAs]() As String
            Get
                Return Me._As
            End Get
        End Property
        Private _As As String

        ''' <summary>
        ''' Holds additional prefix to be added to column name.
        ''' </summary>
        Public Property Prefix() As String
            Get
                Return Me._Prefix
            End Get
            Set(ByVal Value As String)
                Me._Prefix = Value
            End Set
        End Property
        ''' <summary>
        ''' No constructor assigns Prefix, so it is Nothing until a caller sets it.
        ''' </summary>
        Private _Prefix As String

        ''' <summary>
        ''' Any list passed in is appended to and returned as the same instance. When none is
        ''' passed, a new list is built and returned, but the caller's argument variable is not set
        ''' to it, so only the return value carries the result.
        ''' </summary>
        Public Function GetAllSelectedTables(Optional ByRef selTables As List(Of String) = Nothing) As List(Of String)
            Dim tables As List(Of String)
            If selTables Is Nothing Then
                tables = New List(Of String)()
            Else
                tables = selTables
            End If
            AppendSelectedTables(tables)
            Return tables
        End Function

        ''' <summary>
        ''' Appends table names in tree order, left before right, and adds no name twice. The list
        ''' is shared across the whole recursion.
        ''' </summary>
        Private Sub AppendSelectedTables(ByRef selectedTables As System.Collections.Generic.List(Of String))
            If Type = ItemType.Column Then
                ' For a virtual table the real table comes from the inner column, so the virtual
                ' name never enters the list. Otherwise the alias is preferred over the code name.
                ' For example, two columns of Orders both aliased "T1" add "T1" once: the second
                ' is skipped because the list already holds "T1".
                If Column.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                    If Not selectedTables.Contains(Column.InnerColumn.TableDefinition.TableCodeName) Then
                        selectedTables.Add(Column.InnerColumn.TableDefinition.TableCodeName)
                    End If
                ElseIf Not (selectedTables.Contains(Column.TableDefinition.TableCodeName) OrElse selectedTables.Contains(Me.TableAlias)) Then
                    If Not String.IsNullOrEmpty(Me.TableAlias) Then
                        selectedTables.Add(Me.TableAlias)
                    Else
                        selectedTables.Add(Column.TableDefinition.TableCodeName)
                    End If
                End If
            ElseIf Type = ItemType.AllColumns Then
                ' A whole-table item adds nothing, so a SELECT made only of AllColumns items
                ' yields an empty list.
                Return
            ElseIf Type = ItemType.Operation Then
                ' Operands may be Nothing; a unary aggregate has no RightItem.
                If LeftItem IsNot Nothing Then
                    LeftItem.AppendSelectedTables(selectedTables)
                End If

                If RightItem IsNot Nothing Then
                    RightItem.AppendSelectedTables(selectedTables)
                End If
            ElseIf Type = ItemType.Query Then
                'Not current
            End If
        End Sub
    End Class

End Namespace
