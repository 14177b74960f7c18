' Supplies SQL text fragments for a relational adapter by forwarding every call to RDbAdapterUtils
' together with the adapter's AdapterMetaData.AdapterType, so the output depends on the database
' type named there and not on the adapter object itself. The class keeps no state, so one instance
' can serve any number of adapters. SqlGenerationArgs bundles an encoder with the adapter it
' should be called with and two flags for SQL generation.
Option Strict On
Namespace Data.SqlProvider

    Public Class SqlFragmentEncoder
        Implements IAdapterSqlFragmentEncoder

        ''' <summary>
        ''' Only name and the adapter type reach RDbAdapterUtils; encodeAsUnicode takes no part in
        ''' the result. As in every member here, adapter and its AdapterMetaData must be non-null,
        ''' since nothing guards the dereference and no exception is caught.
        ''' </summary>
        Function EncodeIdentifier(ByVal name As String, encodeAsUnicode as Boolean, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.EncodeIdentifier
            Return RDbAdapterUtils.EncodeIdentifier(name, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal operation As SqlBuilderColumnOperation.OperationType, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operation, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal operation As SqlBuilderColumnOperation.OperationType, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(col, aliasInfo, operation, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal tableDef As TableDefinition, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(tableDef, adapter.AdapterMetaData.AdapterType)
        End Function

        Public Function ToCaseInsensitiveSql(ByVal sqlExpression As String, adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.ToCaseInsensitiveSql
            Return RDbAdapterUtils.ToCaseInsensitiveSql(sqlExpression, adapter.AdapterMetaData.AdapterType)
        End Function

        ''' <summary>
        ''' String operands carry their encodeAsUnicode flag through, unlike EncodeIdentifier, so
        ''' the same text can encode differently depending on it.
        ''' </summary>
        Function Encode(ByVal operand As String, encodeAsUnicode as Boolean, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, encodeAsUnicode, adapter.AdapterMetaData.AdapterType)
        End Function

        ''' <summary>
        ''' timeOnly defaults to False and is forwarded last, matching the parameter order
        ''' RDbAdapterUtils takes for dates.
        ''' </summary>
        Function Encode(ByVal operand As Date, ByVal adapter As IRelationalDataAdapter, Optional ByVal timeOnly As Boolean = False) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType, timeOnly)
        End Function

        ''' <summary>
        ''' The numeric, binary and Guid overloads are chosen by the operand's compile-time type;
        ''' each forwards just the value and the adapter type.
        ''' </summary>
        Function Encode(ByVal operand As Long, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal operand As Double, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal operand As Decimal, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal operand As Byte(), ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType)
        End Function

        Function Encode(ByVal operand As Guid, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.Encode
            Return RDbAdapterUtils.Encode(operand, adapter.AdapterMetaData.AdapterType)
        End Function

        Function EscapeLikeExpression(ByVal operand As String, ByVal isLiteral As Boolean, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.EscapeLikeExpression
            Return RDbAdapterUtils.EscapeLikeExpression(operand, isLiteral, adapter.AdapterMetaData.AdapterType)
        End Function

        ''' <summary>
        ''' The target type is always expressed as an OleDbType, whatever database the adapter type
        ''' names.
        ''' </summary>
        Function ExplicitlyCastExpression(ByVal operand As String, ByVal toType As System.Data.OleDb.OleDbType, ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.ExplicitlyCastExpression
            Return RDbAdapterUtils.ExplicitlyCastExpression(operand, toType, adapter.AdapterMetaData.AdapterType)
        End Function

        ''' <summary>
        ''' A parameterized read-only property: it is evaluated on each access and takes the adapter
        ''' as its index argument.
        ''' </summary>
        ReadOnly Property IsEmptyStringEqualsNull(ByVal adapter As IRelationalDataAdapter) As Boolean Implements IAdapterSqlFragmentEncoder.IsEmptyStringEqualsNull
            Get
                Return RDbAdapterUtils.IsEmptyStringEqualsNull(adapter.AdapterMetaData.AdapterType)
            End Get
        End Property

        Function ConvertDBException(ByVal e As Exception, ByVal msg As String, ByVal adapter As IRelationalDataAdapter) As Exception Implements IAdapterSqlFragmentEncoder.ConvertDBException
            ' The leading argument of RDbAdapterUtils.ConvertDBException is passed as Nothing, so
            ' only the exception, message and adapter type inform the converted exception.
            Return RDbAdapterUtils.ConvertDBException(Nothing, e, msg, adapter.AdapterMetaData.AdapterType)
        End Function

        Function GetConcatOperator(ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.GetConcatOperator
            Return RDbAdapterUtils.GetConcatOperator(adapter.AdapterMetaData.AdapterType)
        End Function

        Function GetTrueValue(ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.GetTrueValue
            Return RDbAdapterUtils.GetTrueValue(adapter.AdapterMetaData.AdapterType)
        End Function

        Function GetFalseValue(ByVal adapter As IRelationalDataAdapter) As String Implements IAdapterSqlFragmentEncoder.GetFalseValue
            Return RDbAdapterUtils.GetFalseValue(adapter.AdapterMetaData.AdapterType)
        End Function
    End Class

    ''' <summary>
    ''' Carries the encoder and adapter together so code generating SQL can call encoder methods
    ''' with the matching adapter; both properties start as Nothing until a caller sets them.
    ''' </summary>
    Public Class SqlGenerationArgs
        Public Property Encoder As IAdapterSqlFragmentEncoder
        Public Property Adapter As IRelationalDataAdapter
        ''' <summary>
        ''' Both flags default to False, so a caller sets only the ones it needs.
        ''' </summary>
        Public Property GenerateCheckSum As Boolean = False
        Public Property [Internal] As Boolean = False
    End Class

End Namespace
