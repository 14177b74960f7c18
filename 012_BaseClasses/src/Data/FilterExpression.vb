Option Strict On
Option Explicit On


Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Reflection
Imports System.Runtime.CompilerServices


Namespace Data

	''' <summary>
	''' Represents a portion or the entirety of a filter expression that is used during data
	''' retrieval.
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> _
	Public Class FilterExpression
		Implements ICloneable
		#Region "Inner classes"
		Public Class FilterExpressionExecutionSpeedComparer
			Implements IComparer
			#Region "Constructor"
			Public Sub New()
				MyBase.New()
			End Sub
			#End Region 'Constructor

			''' <summary>
			''' Ascending order puts the expected fastest expressions first. Nothing, and
			''' expressions that are empty after trimming, sort before everything else.
			''' </summary>
			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				If IsNothing(x) AndAlso IsNothing(y) Then
					Return 0
				End If
				If IsNothing(x) Then
					Return -1
				End If
				If IsNothing(y) Then
					Return 1
				End If

				' Any non-Nothing argument that is not a FilterExpression throws
				' InvalidCastException.
				Dim feFirstItem As FilterExpression = DirectCast(x, FilterExpression)
				Dim feSecondItem As FilterExpression = DirectCast(y, FilterExpression)

				If Len(Trim(feFirstItem.Expression)) < 1 AndAlso Len(Trim(feSecondItem.Expression)) < 1 Then
					Return 0
				End If
				If Len(Trim(feFirstItem.Expression)) < 1 Then
					Return -1
				End If
				If Len(Trim(feSecondItem.Expression)) < 1 Then
					Return 1
				End If

				Dim aFirstExpressionProperties As ExpressionProperties = feFirstItem.Properties
				Dim aSecondExpressionProperties As ExpressionProperties = feSecondItem.Properties


				'get properties that differ
				Dim diffProperties As ExpressionProperties = aFirstExpressionProperties Xor aSecondExpressionProperties

				' first, check to see what is the indexing situation
				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.Indexed) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.Indexed = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.Indexed), -1, 1), Integer)
				End If

				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.FastExecutionSpeed) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.FastExecutionSpeed = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.FastExecutionSpeed), -1, 1), Integer)
				End If

				' The sign is reversed here: the item that has a slow flag sorts after the other.
				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.VerySlowExecutionSpeed) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.VerySlowExecutionSpeed = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.VerySlowExecutionSpeed), 1, -1), Integer)
				End If

				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.SlowExecutionSpeed) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.SlowExecutionSpeed = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.SlowExecutionSpeed), 1, -1), Integer)
				End If

				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.PartiallyIndexed) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.PartiallyIndexed = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.PartiallyIndexed), -1, 1), Integer)
				End If

				' An item marked compound sorts before a non-compound one.
				If 0 <> (diffProperties And FilterExpression.ExpressionProperties.CompoundExpression) Then
					Return CType(IIf(FilterExpression.ExpressionProperties.CompoundExpression = (aFirstExpressionProperties And FilterExpression.ExpressionProperties.CompoundExpression), -1, 1), Integer)
				End If

				' as a last resort: use string comparison to compare expression clauses

				Return String.Compare(feFirstItem.Expression, feSecondItem.Expression)

			End Function
		End Class
		#End Region 'Inner Classes

		#Region "Properties"
		''' <summary>
		''' Flags enum; values combine bitwise and are ranked by
		''' FilterExpressionExecutionSpeedComparer.
		''' </summary>
		<Flags(), Serializable()> _
		Public Enum ExpressionProperties As Integer
			Unspecified = 0

			' If 'CompoundExpression' bit is set, then the expression
			' is composed of various parts that are combined by AND, OR, or XOR.
			CompoundExpression = 1

			' If 'Indexed' bit is set, then all subexpressions are indexed.
			' A fast execution speed indicates at worst O(log(n)).
			Indexed = 2

			' If 'PartiallyIndexed' bit is set, then at least one subexpression is indexed.
			' ExecutionSpeedFast cannot be set if ExpressionIsPartiallyIndexed is set.
			PartiallyIndexed = 4

			' the following properties are mutually exclusive; at the most
			' one of the must be set. Note that execution properties are optional
			' because sometimes they cannot be easily predicted.

			' Fast execution speed indicates at worst O(log(n)).
			FastExecutionSpeed = 8

			' Slow execution speed indicates at worst O(count(n)).
			SlowExecutionSpeed = 16

			' 'VerySlowExecutionSpeed' determines usually O(n) or worse.
			VerySlowExecutionSpeed = 32
		End Enum
		#End Region 'Properties

		#Region "Data members"
		Private _Expression As String
		Private _Properties As FilterExpression.ExpressionProperties
		''' <summary>
		''' Assigned only here and exposed read-only, so callers change the list in place rather
		''' than replacing it.
		''' </summary>
		Private _Subexpressions As ArrayList = New ArrayList(0)
		Private _SubexpressionCompoundingOperator As CompoundFilter.CompoundingOperators
		#End Region 'Data members

		#Region "Constructors"
		Public Sub New()
			Me.New(Nothing, ExpressionProperties.Unspecified)
		End Sub
		Public Sub New(ByVal sqlExpr As String,  ByVal exprProperties As ExpressionProperties)
			MyBase.New()
			Me.Expression = sqlExpr
			Me.Properties = exprProperties
		End Sub
		Public Sub New(ByVal sqlExpr As String, ByVal exprProperties As ExpressionProperties, ByVal subExprs As FilterExpression(), ByVal subExprOperator As CompoundFilter.CompoundingOperators)
			Me.New(sqlExpr, exprProperties)
			' Nothing or an empty array leaves the list empty, which marks the expression as
			' simple rather than compound.
			If IsNothing(subExprs) OrElse (subExprs.Length < 1) Then
				Me.Subexpressions.Clear()
			Else
				Me.Subexpressions.AddRange(subExprs)
			End If
			Me.SubexpressionCompoundingOperator = subExprOperator
		End Sub
		#End Region 'Constructors

		#Region "Public Static Methods"
		Public Shared Function CreateCompoundFilterExpression( _
				ByVal subexpressions As FilterExpression(), _
				ByVal compoundingOperator As CompoundFilter.CompoundingOperators _
			) As FilterExpression

			Return CompoundFilter.CreateCompoundFilterExpression(subexpressions, compoundingOperator)
		End Function 'CreateCompoundFilterExpression

		' This static method is used when filter expressions are used to compose another
		' compound filter expression.
		' The properties of the two subexpressions are combined with AND. If both are indexed,
		' the 'partially indexed' bit is reset; otherwise, if either one is indexed or partially
		' indexed, 'partially indexed' is set.
		Public Shared Function CreateCompoundExpressionProperties( _
			ByVal ep1 As ExpressionProperties, _
			ByVal ep2 As ExpressionProperties _
		) As ExpressionProperties

			' Only bits set in both inputs survive, so a speed flag is kept only when both sides
			' share it. Example: Indexed|Fast (10) with PartiallyIndexed|Slow (20) gives 0, then
			' PartiallyIndexed|CompoundExpression = 5.
			Dim properties As ExpressionProperties = ep1 And ep2

			If 0 <> (properties And ExpressionProperties.Indexed) Then
				properties = properties And Not ExpressionProperties.PartiallyIndexed
			Else
				' &H6 is Indexed (2) Or PartiallyIndexed (4).
				If 0 <> ((CInt(ep1) Or CInt(ep2)) And &H6) Then 'EP_INDEXED_OR_PARTIALLY_INDEXED
					properties = properties Or ExpressionProperties.PartiallyIndexed
				Else
					properties = properties And Not ExpressionProperties.PartiallyIndexed
				End If
			End If
			' The result is always marked compound, whatever the inputs were.
			properties = properties Or ExpressionProperties.CompoundExpression
			Return properties
		End Function
		#End Region 'Public Static Methods

		#Region "Properties"
		Public Property Expression() As String
			Get
				Return _Expression
			End Get
			Set(ByVal Value As String)
				' Trimming on assignment means Equals and GetHashCode ignore surrounding
				' whitespace.
				_Expression = Trim(Value)
			End Set
		End Property
		Public Property Properties() As FilterExpression.ExpressionProperties
			Get
				Return _Properties
			End Get
			Set(ByVal Value As FilterExpression.ExpressionProperties)
				_Properties = Value
			End Set
		End Property

		''' <summary>
		''' Array of sub expressions that make up the compound expression. All these
		''' expressions are compounded via SubexpressionCompoundingOperator. If the array is empty, then
		''' the current instance represents a simple (non compound) filter.
		''' </summary>
		''' <value></value>
		''' <remarks></remarks>
		Public ReadOnly Property Subexpressions As ArrayList
			Get
				Return _Subexpressions
			End Get
		End Property

		Public Property SubexpressionCompoundingOperator As CompoundFilter.CompoundingOperators
			Get
				Return _SubexpressionCompoundingOperator
			End Get
			Set(ByVal Value As CompoundFilter.CompoundingOperators)
				_SubexpressionCompoundingOperator = Value
			End Set
		End Property
		#End Region

		#Region "Object overrides"

#Disable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.Equals(Object)'
		''' <summary>
		''' Only Expression is compared; Properties and subexpressions are ignored. GetHashCode uses
		''' the same field, so the two stay consistent.
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
#Enable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.Equals(Object)'
			Try
				If IsNothing(obj) OrElse Not GetType(FilterExpression).IsInstanceOfType(obj) Then
					Return False
				End If
				Return Me.Expression = CType(obj, FilterExpression).Expression
			Catch
				' Must be wrongly typed
				Return False
			End Try
		End Function
#Disable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.GetHashCode()'
		Public Overrides Function GetHashCode() As Integer
#Enable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.GetHashCode()'
			Try
				Return Me.Expression.GetHashCode()
			Catch
				' Expression is not set
				Return -1
			End Try
		End Function

		#End Region

		#Region "ICloneable implementation"

#Disable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.Clone()'
		Public Function Clone() As Object Implements System.ICloneable.Clone
#Enable Warning BC42376  ' Missing XML comment for publicly visible type or member 'FilterExpression.Clone()'
			Return MiscUtils.CloneObject(Me)
		End Function

		#End Region

	End Class

End Namespace
