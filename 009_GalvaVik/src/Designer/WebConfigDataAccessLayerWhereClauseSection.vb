' Defines the object shape the where-clause section maps onto: DataAccessLayerWhereClause is the
' element the serializer reads and writes, and it holds two arrays whose entries are WhereClause
' and Formula objects. The outer class has no fields and only groups the three nested classes.
' With no Xml attributes, every element name comes from a class or property name, so renaming
' either changes what is written and stops existing sections from binding.
Namespace Designer
    ''' <summary>
    ''' The web.config section DataAccessLayerWhereClause: the global where clauses and the field
    ''' formulas of an application. WebConfigSettings reads and writes it whole with XmlSerializer,
    ''' so the classes are Public and each value is a property with a setter.
    ''' </summary>
    Public Class WebConfigDataAccessLayerWhereClauseSection

        Public Class DataAccessLayerWhereClause
            ''' <summary>
            ''' Each array is written as a wrapper named after the property, with one child per
            ''' entry named after its class, e.g. a WhereClauses element holding WhereClause
            ''' elements; a missing wrapper reads back as Nothing and an empty one as a zero-length
            ''' array.
            ''' </summary>
            Private _WhereClauses As WhereClause()
            Private _Formulas As Formula()

            Public Property WhereClauses() As WhereClause()
                Get
                    Return _WhereClauses
                End Get
                Set(ByVal Value As WhereClause())
                    _WhereClauses = Value
                End Set
            End Property

            Public Property Formulas() As Formula()
                Get
                    Return _Formulas
                End Get
                Set(ByVal Value As Formula())
                    _Formulas = Value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' One global filter: column display name (LHS), operator name (Operand) and formula (RHS).
        ''' </summary>
        Public Class WhereClause
            ''' <summary>
            ''' Booleans are written as true or false; an absent element reads as False, and absent
            ''' strings read as Nothing.
            ''' </summary>
            Private _Apply As Boolean
            Private _LHS As String
            Private _Operand As String
            Private _RHS As String
            Private _CompareWithDFKAValue As Boolean
            Private _IgnoreIfEvaluatesToBlankString As Boolean

            Public Property Apply() As Boolean
                Get
                    Return _Apply
                End Get
                Set(ByVal Value As Boolean)
                    _Apply = Value
                End Set
            End Property

            ''' <summary>
            ''' LHS, Operand and RHS are free text; nothing here checks that the column display name
            ''' or operator name exists.
            ''' </summary>
            Public Property LHS() As String
                Get
                    Return _LHS
                End Get
                Set(ByVal Value As String)
                    _LHS = Value
                End Set
            End Property

            Public Property Operand() As String
                Get
                    Return _Operand
                End Get
                Set(ByVal Value As String)
                    _Operand = Value
                End Set
            End Property

            Public Property RHS() As String
                Get
                    Return _RHS
                End Get
                Set(ByVal Value As String)
                    _RHS = Value
                End Set
            End Property

            Public Property CompareWithDFKAValue() As Boolean
                Get
                    Return _CompareWithDFKAValue
                End Get
                Set(ByVal Value As Boolean)
                    _CompareWithDFKAValue = Value
                End Set
            End Property

            Public Property IgnoreIfEvaluatesToBlankString() As Boolean
                Get
                    Return _IgnoreIfEvaluatesToBlankString
                End Get
                Set(ByVal Value As Boolean)
                    _IgnoreIfEvaluatesToBlankString = Value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' One field formula: the event it runs on (e.g. "Initialize when reading"), the column
        ''' display name and the formula text.
        ''' </summary>
        Public Class Formula
            ''' <summary>
            ''' Apply follows the same rule as in WhereClause: it is False when the element is
            ''' missing.
            ''' </summary>
            Private _Apply As Boolean
            Private _Event As String
            Private _ColumnName As String
            Private _Value As String

            Public Property Apply() As Boolean
                Get
                    Return _Apply
                End Get
                Set(ByVal Value As Boolean)
                    _Apply = Value
                End Set
            End Property

            ''' <summary>
            ''' Brackets let the property take the keyword Event as its name; the element is still
            ''' written as Event.
            ''' </summary>
            Public Property [Event]() As String
                Get
                    Return _Event
                End Get
                Set(ByVal Value As String)
                    _Event = Value
                End Set
            End Property

            Public Property ColumnName() As String
                Get
                    Return _ColumnName
                End Get
                Set(ByVal Value As String)
                    _ColumnName = Value
                End Set
            End Property

            ''' <summary>
            ''' Inside the setter the parameter named Value hides the property, so _Value = Value
            ''' stores the incoming value rather than reading the property back.
            ''' </summary>
            Public Property Value() As String
                Get
                    Return _Value
                End Get
                Set(ByVal Value As String)
                    _Value = Value
                End Set
            End Property
        End Class

    End Class
End Namespace
