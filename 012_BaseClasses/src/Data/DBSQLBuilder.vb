#Region " Imports "

Imports System.Collections.Generic

Imports BaseClasses.Data.SqlProvider

#End Region

Namespace Data


''' --------------------------------------------------------------------------------
''' <summary>
'''   An NOT filter.
''' </summary>
''' <remarks>
''' This filter takes another filter and negate it.  For example, the following 
''' code will return a filter that selects all products where the product status 
''' is not active. 
''' <code>
''' Dim filter As NotFilter ( ProductStatus.StatusIsActive );
''' </code>
''' </remarks>
''' -
<Serializable()> _
Public Class NotFilter
	Inherits BaseFilter

	''' <summary>
	''' Child element name for the inner filter, shared by SerializeToXml and DeSerializeFromXml.
	''' </summary>
	Public Const IML_TAG_FILTER As String = "Fil"

	Private _Filter As BaseFilter

	''' <summary>
	''' Creates an empty filter object
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	'''   Constructs a <c>NotFilter</c>.
	''' </summary>
	''' <remarks>
	'''   The passed filter will be negated.
	''' </remarks>
	Public Sub New(ByVal filter As BaseFilter)
		Me.Filter = filter
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' An inner filter to be negated.
	''' </summary>
	''' <remarks>
	'''	Events raised by the inner filter will be propagated up the object hierarchy.
	''' </remarks>
	''' -
	Public Property Filter() As BaseFilter

		Get
			Return _Filter
		End Get

		Set(ByVal value As BaseFilter)
			' The handler is detached from the old inner filter first, so it stops raising this
			' filter's event once replaced.
			If Not IsNothing(_Filter) Then
				RemoveHandler Me.Filter.FilterChanged, AddressOf OnInnerFilterChanged
			End If

			_Filter = value

			If Not IsNothing(_Filter) Then
				AddHandler Me.Filter.FilterChanged, AddressOf OnInnerFilterChanged
			End If

			' Raised on every assignment, including setting Nothing or the same filter again.
			RaiseFilterChanged()
		End Set

	End Property

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Create a filter object with the negation of the inserted filter.
	''' </summary>
	''' <param name="filter">	filter to be negated	</param>
	''' <returns>
	'''   A filter object containing the negated expression
	'''   of the inserted filter.
	''' </returns>
	''' <remarks>
	'''	Translates the objects to a sql filter and negate it
	'''	<b>NOTE:</b> The object hierarchy is not modified by this method.
	'''	All objects returned are newly constructed.
	''' </remarks>
	''' -
	Private Shared Function ConstructExpression(ByVal filter As BaseFilter, ByVal generationArgs As SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
		If Not filter Is Nothing Then
			' joinList is passed by reference, so joins required by the inner filter are added to
			' the caller's list.
			Dim fe As FilterExpression = filter.ToSql(generationArgs, joinList)
			' An empty or blank inner expression is returned as is, so a disabled or empty inner
			' filter adds no NOT at all.
			If Len(Trim(fe.Expression)) > 0 Then
				' Place the NOT expression's enclosed in parenthesis
				fe.Expression = String.Format("(NOT {0})", fe.Expression)
			End If
			Return fe
		End If

		' return an empty fe
		Return New FilterExpression
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Create a filter object with the negation of the embedded filter.
	''' </summary>
	''' <para retval="filter">
	'''   A filter object containing the negated expression
	'''   of the inserted filter.
	'''	</para>
	''' <remarks>
	'''   Translates the objects to a sql filter
	'''  <b>NOTE:</b> The object hierarchy is not modified by this method.
	'''   All objects returned are newly constructed.
	''' </remarks>
	''' -
	Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
		If Not Enabled Then
			' A disabled filter contributes no expression and adds no joins.
			Return New FilterExpression
		End If

		Return NotFilter.ConstructExpression(Filter, generationArgs, joinList)
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Resolves itself.
	''' </summary>
	''' <para returns="filter">
	'''   A filter object capable of being translated into sql.</para>
	''' -
	Protected Friend Overrides Function Resolve() As BaseFilter
		Return Me
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Resolves the object
	''' </summary>
	''' <returns>
	'''   Whether the object is resolved
	'''</returns>
	''' -
	Protected Friend Overrides Function IsResolved() As Boolean
		Return True
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Whether the inner filter applies to the given table.
	''' </summary>
	''' -
	Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
		' Requires the inner filter to be set.
		Return Me.Filter.IsFilterForTable(table)
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Internal event handler.  Propagates the events raised by contained filters 
	'''   up the object hierachy.  
	''' </summary>
  ''' -
  Public Sub OnInnerFilterChanged(ByVal source As Object, ByVal args As EventArgs)
    RaiseFilterChanged()
  End Sub

	''' --------------------------------------------------------------------------------
	'''	Creates a new filter instance using the serialized xml string.
	''' <remarks>
	'''	Deserializes an xml string to class instance.
	''' </remarks>
	''' -
	Public Shared Shadows Function DeSerializeFromXml(ByVal myElementStr As String) As NotFilter

		Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

		' The attribute must hold Boolean text such as "True" or "False"; an absent or other value
		' makes the conversion throw.
		Dim enabled As Boolean = CType(myElement.GetAttribute("enabled"), Boolean)

		Dim notFilter As New NotFilter
		notFilter._Enabled = enabled

		' Takes the first child element with this tag, matching what SerializeToXml writes; none
		' means no inner filter.
		Dim filterElement As System.Xml.XmlElement = myElement(NotFilter.IML_TAG_FILTER)
		If (Not filterElement Is Nothing) Then
			' Assigning through the property attaches the change handler to the deserialized inner
			' filter.
			notFilter.Filter = BaseFilter.DeSerializeFromXml(filterElement.OuterXml)
		End If

		Return notFilter

	End Function

	''' --------------------------------------------------------------------------------
	''' <returns>
	''' Serializes to an Xml Element.
	''' </returns>
	'''	<remarks>
	'''	Serializes the current object to an xml node.
	''' </remarks>
	''' -
	Public Overrides Function SerializeToXml(ByVal name As String) As System.Xml.XmlElement

		Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
		myElement.SetAttribute(BaseFilter.IML_ATTRIBUTE_FILTER_TYPE, BaseFilter.FILTER_TYPE_NOT)
		' Written as "True" or "False", the form DeSerializeFromXml converts back.
		myElement.SetAttribute("enabled", CType(Me._Enabled, String))

		If Not Me.Filter Is Nothing Then
			myElement.AppendChild(Me.Filter.SerializeToXml(NotFilter.IML_TAG_FILTER))
		End If

		Return myElement

	End Function

	Protected Friend Overrides Sub SetTableAlias(tableALias As String)
		If Not Me.Filter Is Nothing Then
			' The alias is passed on so the inner filter's columns use the same table alias as
			' this one.
			Me.Filter.SetTableAlias(tableALias)
		End If
	End Sub

End Class


''' --------------------------------------------------------------------------------
''' <summary>
'''   OrderBy hold a list of column names and the sorting order for
'''   each column.
''' </summary>
''' <remarks>
'''   OrderBy is a powerful class.  In addition to holding a list of column
'''   names and the sorting order for each column, it can translate the information
'''   to a well-formed SQL "ORDER BY" string.  
'''	<br/>
'''	The most powerful part of the class is the Resolve function, in which the class
'''	can translate a list of columns to a list of columns in another table with the
'''	same value.  For example, if you need to provide an order for a column
'''	which is a foreign key value, you will normally want the value of the
'''	display column from the foreign table.
'''	<br/>
'''	The following code illustrates the application of this feature.
''' <p/>	
''' <code>
'''   Dim onCOls As New OrderBy ( True )
'''   onCols.AddColumn ( Employees.LastName, OrderBy.OrderDir.Ascending )
''' </code>
'''	Given the code snippet above, calling ORderBy.ToSql() will translate the column
'''	Employee.LastName into the following SQL fragment.
'''	<code>
''' USERS_TBL.LastNAme ASC
''' </code>
'''	However, you may need the values that are visible to the user's.  Since the 
'''	<c>Supervisor</c> column of the <c>Employees</c> table is a foreign key into the
'''	the primary key of the <c>Users</c> table, what the user will see is the 
''' value of the display columns for the <c>Users</c> table.  Therefore, you
''' should use the following code.
''' <p/>	
''' <code>
'''   Dim onCOls As New OrderBy ( True )
'''   onCols.AddColumn ( Employees.Supervisor, OrderBy.OrderDir.Ascending )
''' </code>
''' Calling OrderBy.Resolve will return an OrderBy object with the display columns of
''' the <c>Users</c> table ( <c>Users.LastName</c> and <c>Users.FirstName</c> ) 
''' instead of the <c>Employee.Supervisor</c> column.
''' </remarks>
''' <seealso cref="WhereClause"></seealso> 
''' <seealso cref="Database.GetRecordList"></seealso> 
''' -
<Serializable()> _
Public Class OrderBy
  Inherits BaseSqlBuilder
  Implements System.ICloneable

  Public Const IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS As String = "ExpFKCols"
  Public Const IML_TAG_IS_CASE_SENSITIVE As String = "CaseSens"

  Shared Sub New()

    Try

    Catch ex As Exception

    End Try
  End Sub


#Region " Constructors "

	Private bExpandForeignKeyColums As Boolean

	Private bIsCaseInSensitive As Boolean

  Public Sub New(ByVal bExpandForeignKeyColums As Boolean, bIsCaseInSensitive As Boolean)
    Me.ExpandForeignKeyColums = bExpandForeignKeyColums
    Me.IsCaseInSensitive = bIsCaseInSensitive
  End Sub

#End Region

#Region " Properties "

  Public Property ExpandForeignKeyColums() As Boolean
    Get
      Return Me.bExpandForeignKeyColums
    End Get
    Set(ByVal Value As Boolean)
			Me.bExpandForeignKeyColums = Value
		End Set
	End Property

	Public Property IsCaseInSensitive() As Boolean
		Get
			Return Me.bIsCaseInSensitive
		End Get
		Set(ByVal Value As Boolean)
			Me.bIsCaseInSensitive = Value
		End Set
	End Property

	Private bIsReadOnly As Boolean = False
	Public Property IsReadOnly() As Boolean
		Get
			Return Me.bIsReadOnly
		End Get
		Set(ByVal Value As Boolean)
			Me.bIsReadOnly = Value
		End Set
	End Property

  ReadOnly Property Items() As OrderByItem()
    Get
      ' Each call builds a new array; replacing its elements leaves this list alone, but the items
      ' in it are the same objects.
      Return CType(Me.orderColumns.ToArray(GetType(OrderByItem)), OrderByItem())
    End Get
	End Property

#End Region

#Region " Public Methods "

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Adds a column and the specified sort direction to the end of the list of 
	''' order by columns.
	'''   </summary>
	''' <param name="col">	Column to add to the list of Order by columns   </param>
	''' <param name="orderDirection">	Direction in which to sort the column.   </param>
	''' -
	Public Overridable Sub AddColumn(ByVal col As BaseColumn, ByVal orderDirection As OrderByItem.OrderDir)

    Dim orc As New OrderByItem(col, orderDirection)
    Me.orderColumns.Add(orc)

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Adds a column and the specified sort direction to the end of the list of 
	''' order by columns.
	'''   </summary>
	''' <param name="col">	Column to add to the list of Order by columns   </param>
	''' <param name="orderDirection">	Direction in which to sort the column.   </param>
	''' -
	Public Overridable Sub Add(ByVal col As BaseColumn, ByVal orderDirection As OrderByItem.OrderDir)

		Dim orc As New OrderByItem(col, orderDirection)
		Me.orderColumns.Add(orc)

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Adds a column and the specified sort direction to the end of the list of 
	''' order by columns.
	'''   </summary>
	''' <param name="col">	Column to add to the list of Order by columns   </param>
	''' <param name="aliasInfo">	Column alias information.   </param>
	''' <param name="orderDirection">	Direction in which to sort the column.   </param>
	''' -
	Public Overridable Sub AddColumn(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal orderDirection As OrderByItem.OrderDir)

		Dim orc As New OrderByItem(col, aliasInfo, orderDirection)
		Me.orderColumns.Add(orc)

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Adds a column and the specified sort direction to the end of the list of 
	''' order by columns.
	'''   </summary>
	''' <param name="col">	Column to add to the list of Order by columns   </param>
	''' <param name="aliasInfo">	Column alias information.   </param>
	''' <param name="orderDirection">	Direction in which to sort the column.   </param>
	''' -
	Public Overridable Sub Add(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal orderDirection As OrderByItem.OrderDir)

		Dim orc As New OrderByItem(col, aliasInfo, orderDirection)
		Me.orderColumns.Add(orc)

	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Returns the order by entry corresponding to the parameter
	''' </summary>
	''' <returns>	The order by item for the font column or null   </returns>
	''' <remarks>	Allows access to the order by column entry without exposing the entire order by class.   </remarks>
	''' -
  Public Overloads Function GetColumn(ByVal col As BaseColumn) As OrderByItem
    If col Is Nothing Then
      Return Nothing
    End If

    Dim obiItem As OrderByItem
    For Each obiItem In Me.orderColumns
      ' Returns the first match; a later entry for the same column is never reached.
      If BaseColumn.Equals(obiItem.Column, col) Then Return obiItem
    Next
    Return Nothing
  End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Returns the order by entry corresponding to the parameter
	''' </summary>
	''' <returns>	The order by item for the font column or null   </returns>
	''' <remarks>	Allows access to the order by column entry without exposing the entire order by class.   </remarks>
	''' -
	Public Function Find(ByVal col As BaseColumn) As OrderByItem
		If col Is Nothing Then
			Return Nothing
		End If

		Dim obiItem As OrderByItem
		For Each obiItem In Me.orderColumns
			' Returns the first match; a later entry for the same column is never reached.
			If BaseColumn.Equals(obiItem.Column, col) Then Return obiItem
		Next
		Return Nothing
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Reverses the sort direction for all columns
	''' </summary>
	''' <remarks>	Useful when trying to add paging support   </remarks>
	''' -
	Public Overridable Sub Reverse()
		Dim obi As OrderByItem
		For Each obi In Me.orderColumns
			' Items shared with another OrderBy through AddColumns or AddOrderByItem are flipped
			' there as well.
			obi.Reverse()
		Next
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Add additional columns to this order by object
	''' </summary>
	''' <remarks>
	'''	The following code illustrates the usage of the AddColumns mehtod
	'''	<code>
	'''	Dim orderByA as OrderBy(true)
	'''	orderByA.AddColumn ( Employees.Salary, OrderBy.OrderDir.Descending )
	'''
	'''	Dim orderByB as OrderBy(true)
	'''	orderByA.AddColumn ( Employees.LastName , OrderBy.OrderDir.Ascending )
	'''
	'''	orderByA.AddColumn ( orderByB )
	''' </code>
	'''	<b>Note:</b> orderByA first sort by Salary in descending order and will sort 
	'''	by <c>orderByB</c>
	'''	<br/>When executed, the sql snippet will appear as 
	''' <code>
	''' ORDER BY   Salary DESC, LastName ASC
	''' </code>
	'''	</remarks>
	''' -
	Public Sub AddColumns(ByVal cols As OrderBy)
		Dim obiItem As OrderByItem
		For Each obiItem In cols.orderColumns
			' The same item objects are shared, not copied, so a later Reverse on either OrderBy
			' also flips the other's items.
			Me.orderColumns.Add(obiItem)
		Next
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Adds an OrderbyItem to the list.
	''' </summary>
	''' -
	Public Sub AddOrderByItem(ByVal orderbyItem As OrderByItem)
		' The item is stored by reference; changes made to it afterwards show up in this list.
		Me.orderColumns.Add(orderbyItem)
	End Sub



	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Remove all columns from the list.  Make the object equivalent
	'''   to an empty sort list.
	''' </summary>
	''' -
	Public Sub RemoveAllColumns()
		Me.orderColumns.Clear()
	End Sub

	Public Sub Reset()
		Me.orderColumns.Clear()
	End Sub

	''' <summary>
	''' Must hold only OrderByItem objects: Items and SerializeToXml convert the list with
	''' ToArray(GetType(OrderByItem)), which throws on any other element type.
	''' </summary>
	Protected orderColumns As New ArrayList

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Generates the sql string to be included in sql statement.
	''' </summary>
	''' <returns>
	'''	Sql string
	''' </returns>
	''' -
  Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlGenerationArgs, ByVal joinList As TableJoinList) As String
    Return GenSql(generationArgs, joinList, Me.orderColumns, Me.bExpandForeignKeyColums, bIsCaseInSensitive)

  End Function


	''' <summary>
	''' Builds the same list as ToSql, except that each item's OperationType is not applied and
	''' foreign keys are not expanded.
	''' </summary>
	Protected Friend Function ToSqlForAggregates(ByVal generationArgs As SqlGenerationArgs, ByVal joinList As TableJoinList) As String
		Dim sb As New System.Text.StringBuilder("")
		Dim seen As New ArrayList(Me.orderColumns.Count)

		Dim obiItem As OrderByItem
		For Each obiItem In Me.orderColumns
			Dim col As BaseColumn = obiItem.Column

			' Repeats of a column are skipped here too, keeping the first one's direction.
			Dim doappend As Boolean = seen.Contains(col)
			If Not (doappend) Then
				seen.Add(col)
				Dim sqlDir As String = OrderByItem.ToSqlOrderDir(obiItem.OrderDirection)

				If (sb.Length > 0) Then
					sb.Append(", ")
				End If

				Dim exp2 As String = Nothing
				If (bIsCaseInSensitive AndAlso TypeOf (col) Is StringColumn) Then
					exp2 = generationArgs.Encoder.Encode(col, obiItem.AliasInfo, SqlBuilderColumnOperation.OperationType.Upper, generationArgs.Adapter)
				Else
					exp2 = generationArgs.Encoder.Encode(col, obiItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None, generationArgs.Adapter)
				End If

				sb.Append(String.Format("{0} {1}", exp2, obiItem.OrderDirection.ToString()))
			End If
		Next

		Return sb.ToString()
	End Function

  Protected Friend Overrides Function Resolve(ByVal generationArgs As SqlGenerationArgs, ByVal joinList As TableJoinList) As BaseSqlBuilder
		If Not Me.ExpandForeignKeyColums Then
			' return the same object
			Return Me
		End If

    ' The result has expansion turned off, so resolving it again returns it unchanged instead of
    ' expanding twice.
    Dim result As OrderBy = New OrderBy(False, Me.IsCaseInSensitive)

    For Each obiItem As OrderByItem In Me.orderColumns
      Dim bc As BaseColumn = obiItem.Column

      ' Expansion applies only when the column is an expandable, non-composite foreign key and is
      ' marked to apply display-as; any other column is copied through unchanged.
      Dim fKey As Boolean = bc.TableDefinition.IsExpandableNonCompositeForeignKey(bc)

      If (Not bc.IsApplyDisplayAs) Then
        fKey = False
      End If

      ' With no join list there is nowhere to add the join to the parent table, so the original
      ' column is kept.
      If ExpandForeignKeyColums AndAlso fKey AndAlso Not joinList Is Nothing Then

        Dim fk As ForeignKey = bc.TableDefinition().GetExpandableNonCompositeForeignKey(bc)
        Dim fkParentCol As BaseColumn = fk.GetParentColumn(bc)
        ' A fresh alias per expanded column lets two foreign keys into the same parent table join
        ' it twice without their columns colliding.
        Dim newBaseTableAlias As String = BaseTable.GetUniqueTableAlias(bc)

        Dim ai As New IdentifierAliasInfo
        ai.CurrentTableAlias = newBaseTableAlias

        'add type filter join  for discriminations
        Dim joinFilter As New ColumnJoinFilter(bc, Nothing, fkParentCol, ai, BaseFilter.ComparisonOperator.EqualsTo, True)
        ' A left outer join keeps rows whose foreign key is null; an inner join would drop them
        ' from the sorted result.
        joinFilter.JoinMode = BaseFilter.JoinType.LeftOuter
        ' Called only to register the join in joinList; the returned expression is not needed
        ' here.
        joinFilter.ToSql(generationArgs, joinList)

        Dim countBefore As Integer = result.Items.Length
        For Each c As BaseColumn In fk.GetPrimaryKeyDisplayColumns()
          ' Display columns the adapter cannot sort on are left out of the result.
          If (c.IsValuesSortable(generationArgs.Adapter.AdapterMetaData)) Then
            Dim ai2 As New IdentifierAliasInfo
            ai2.CurrentTableAlias = newBaseTableAlias
            result.AddColumn(c, ai2, obiItem.OrderDirection)
          End If
        Next

        If result.Items.Length = countBefore Then
          result.AddColumn(obiItem.Column, obiItem.AliasInfo, obiItem.OrderDirection)
        End If
      Else
        result.AddColumn(obiItem.Column, obiItem.AliasInfo, obiItem.OrderDirection)
      End If
    Next

    Return result

  End Function

  Private Shared Function GenSql(ByVal generationArgs As SqlGenerationArgs, ByVal joinLIst As TableJoinList,
      ByRef columns As System.Collections.ArrayList, ByRef bExpandForeignKeyColums As Boolean, ByRef bIsCaseInSensitive As Boolean) As String
    Dim sb As New System.Text.StringBuilder("")

    Dim seen As New ArrayList(columns.Count)

    For Each obiItem As OrderByItem In columns

      Dim bc As BaseColumn = obiItem.Column

      ' Only the first occurrence of a column counts; a repeat is dropped with its direction, e.g.
      ' Salary Desc then Salary Asc yields only Salary Desc.
      Dim blnDuplicate As Boolean = seen.Contains(bc)

      If Not (blnDuplicate) Then
        seen.Add(bc)

        Dim sqlDir As String = OrderByItem.ToSqlOrderDir(obiItem.OrderDirection)

        If (sb.Length > 0) Then
          sb.Append(", ")
        End If

        Dim exp2 As String
        ' An explicit operation on the item takes precedence over the case-insensitive setting.
        If (obiItem.OperationType <> SqlBuilderColumnOperation.OperationType.None) Then
          exp2 = generationArgs.Encoder.Encode(bc, obiItem.AliasInfo, obiItem.OperationType, generationArgs.Adapter)
        Else
          If (bIsCaseInSensitive AndAlso TypeOf (bc) Is StringColumn) Then
            exp2 = generationArgs.Encoder.Encode(bc, obiItem.AliasInfo, SqlBuilderColumnOperation.OperationType.Upper, generationArgs.Adapter)
          Else
            exp2 = generationArgs.Encoder.Encode(bc, obiItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None, generationArgs.Adapter)
          End If
        End If

        ' The enum name is written, which is the same Asc or Desc text ToSqlOrderDir gives.
        sb.Append(String.Format("{0} {1}", exp2, obiItem.OrderDirection.ToString()))
      End If
    Next

    Return sb.ToString()

  End Function


	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Creates a new filter instance using the serialized xml string.
	''' </summary>
	''' <remarks>
	'''	Deserializes an xml string to class instance.
	''' </remarks>
	''' -
	Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As OrderBy

    Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
    Dim bExpandForeignKeyColums As Boolean = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS)
    ' This element holds the IsCaseInSensitive flag despite its tag name, matching what
    ' SerializeToXml writes.
    Dim bIsCaseInSensitive As Boolean = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_IS_CASE_SENSITIVE)

    Dim orderby As New OrderBy(bExpandForeignKeyColums, bIsCaseInSensitive)

    Dim colorderbys As OrderByItem() = XmlDataObjectDefinition.DeserializeOrderColumnsFromXmlElement(myElement("OrdCols"))

		For Each orbItem As OrderByItem In colorderbys
  		If Not IsNothing(orbItem) Then
        ' Only column and direction are restored; items that come back as Nothing are skipped.
        orderby.AddColumn(orbItem.Column, orbItem.OrderDirection)
      End If
    Next
    Return orderby
  End Function

  Public Overloads Shared Function FromXmlString(myElementStr As String) As OrderBy
		' Any text containing this substring anywhere, even inside a value, is routed to
		' GeoOrderBy.
		If myElementStr.Contains("DestLat") Then
			Return GeoOrderBy.DeSerializeFromXml(myElementStr)
		End If
		Return DeSerializeFromXml(myElementStr)
  End Function

  Public Overrides Function SerializeToXml(ByVal name As String) As System.Xml.XmlElement
    Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)

    myElement.SetAttribute(BaseSqlBuilder.IML_ATTRIBUTE_SELECT_TYPE, BaseSqlBuilder.SELECT_TYPE_ORDER_BY_COLUMNS)

    ' The flags are written as "True" or "False", which is what DeSerializeFromXml reads back.
    Dim fk As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(OrderBy.IML_TAG_EXPAND_FOREIGN_KEY_COLUMNS, CStr(Me.bExpandForeignKeyColums))
    Dim ic As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(OrderBy.IML_TAG_IS_CASE_SENSITIVE, CStr(Me.bIsCaseInSensitive))
    Dim orderColumnsElement As System.Xml.XmlElement = XmlDataObjectDefinition.SerializeOrderColumnsToXmlElement(CType(Me.orderColumns.ToArray(GetType(OrderByItem)), OrderByItem()))

    myElement.AppendChild(fk)
    myElement.AppendChild(ic)

    myElement.AppendChild(orderColumnsElement)

    Return myElement
  End Function

	Public Function ToXmlString() As String
		' The root element name is fixed; DeSerializeFromXml does not read it back.
		Return SerializeToXml("Name").OuterXml
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Return a copy of this OrderBy object.
	''' </summary>
	''' -
	Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
		Dim orderby As New OrderBy(Me.ExpandForeignKeyColums, Me.IsCaseInSensitive)
		For Each obiItem As OrderByItem In Me.orderColumns
			' The copy holds new items with column and direction only, so changing the copy's
			' items leaves these untouched.
			orderby.AddColumn(obiItem.Column, obiItem.OrderDirection)
		Next
		Return orderby
	End Function


#End Region

#Region "Equality functions"


  Public Overloads Shared Function Equals(ByVal obj1 As OrderBy, ByVal obj2 As OrderBy) As Boolean
    ' Two Nothing values are equal; a Nothing first argument against a non-Nothing second is not.
    If (IsNothing(obj1) AndAlso IsNothing(obj2)) Then
      Return True
    End If

    If (IsNothing(obj1)) Then
      Return False
    End If

    ' A Nothing obj2 is handled by the instance Equals, which returns False.
    Return obj1.Equals(obj2)

  End Function


  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Try
      If IsNothing(obj) Then
        Return False
      End If

      If (Me Is obj) Then
        Return True
      End If

      ' obj must be of this instance's runtime type or derive from it.
      If Not Me.GetType().IsInstanceOfType(obj) Then
        Return False
      End If

      Dim orderBy As OrderBy = CType(obj, OrderBy)

      If (Me.IsCaseInSensitive <> orderBy.IsCaseInSensitive) Then
        Return False
      End If

      If (Me.ExpandForeignKeyColums <> orderBy.ExpandForeignKeyColums) Then
        Return False
      End If

      ' Cheap early exit: the hash covers only the two flags and the item count, so matching
      ' hashes still need the full XML comparison below.
      If (Me.GetHashCode() <> orderBy.GetHashCode()) Then
        Return False
      End If

      ' Equality rests on the serialized text, so only what SerializeToXml writes takes part:
      ' alias info and operation type do not.
      Dim myObj As System.Xml.XmlElement = Me.SerializeToXml("abc")
      Dim testObj As System.Xml.XmlElement = orderBy.SerializeToXml("abc")

      If (myObj.OuterXml <> testObj.OuterXml) Then
        Return False
      End If

			Return True
    Catch
      Return False
    End Try
  End Function

  Public Overrides Function GetHashCode() As Int32
		Try
			Dim hashedValue As String = ""
			hashedValue = System.String.Concat(hashedValue, Me.IsCaseInSensitive)
			hashedValue = System.String.Concat(hashedValue, Me.ExpandForeignKeyColums)
			hashedValue = System.String.Concat(hashedValue, Me.orderColumns.Count)
			' For example, case-insensitive False, expansion True and three items give the text
			' "FalseTrue3", so equal objects always share a hash.
			Return hashedValue.GetHashCode()
		Catch
			' A failure yields the fixed value -1 instead of an exception.
			Return -1
		End Try
  End Function

#End Region


End Class

#Region " Order By Item object "

''' --------------------------------------------------------------------------------
''' <summary>
''' OrderByItem provides a way to add a column to an <c>OrderBy</c> object 
''' and determines the order direction of the column.
''' </summary>
''' <example>
''' To add a column from the <c>Employees</c> object to an <c>OrderBy</c> object:
''' <p/>
''' <code>
''' ...myOrderBy.AddColumn ( Employees.Salary, OrderByItem.OrderDir.Descending )
''' </code>
'''	</example>
''' <seealso cref="OrderBy" />
''' -
<Serializable()> _
Public Class OrderByItem
	Public Const IML_TAG_ORDER_DIR As String = "OrderDir"

	Private _col As BaseColumn
	Private _AliasInfo As IdentifierAliasInfo
	Private _orderDir As OrderDir


	Private _operationType As SqlBuilderColumnOperation.OperationType = SqlBuilderColumnOperation.OperationType.None

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''   Reverses the sort direction of the <c>BaseColumn</c>
	''' </summary>
	''' <remarks>
	'''   This function will set the direction to ASC if the direction is DESC and
	'''   set it to DESC if it is ASC.  This is useful if you need to add paging.
	''' </remarks>
	''' -
	Public Sub Reverse()
		' A value other than Asc or Desc is left unchanged.
		If Me.OrderDirection = OrderDir.Asc Then
			Me.OrderDirection = OrderDir.Desc
		ElseIf Me.OrderDirection = OrderDir.Desc Then
			Me.OrderDirection = OrderDir.Asc
		End If
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Translates a string to OrderDirection enum values
	'''   </summary>
	''' <param name="s">	string to be translated	</param>
	''' <returns>	Enum value for the string.   </returns>
	''' <remarks>	
	'''	If the string is not one of the following values, an exception will be thrown:
	'''	<list type="bullet">
	'''	<item>Asc</item>
	'''	<item>Desc</item>
	'''		</list>
	'''	The search is case insensitive.
	''' </remarks>
	''' -
	Public Shared Function ToOrderDir(ByVal s As String) As OrderDir
    Try
      ' Matching ignores case, and numeric text is accepted too: "desc" gives Desc, "1" gives Asc.
      Return CType([Enum].Parse(GetType(OrderDir), s, True), OrderDir)
    Catch ex As Exception
      ' Any parse failure, including Nothing or empty text, surfaces as an ArgumentException on
      ' parameter "s" with the original as inner exception.
      Throw New System.ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(OrderDir)), "s", ex)
    End Try
  End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' Translates an OrderDirection to a string suitable for inclusion in sql
	'''   </summary>
	''' <param name="d">	Input OrderDirection to be translated   </param>
	''' <returns>	sql value for the OrderDirection enum   </returns>
	''' -
	Public Shared Function ToSqlOrderDir(ByVal d As OrderDir) As String
		Select Case d
			Case OrderDir.Asc
				Return "Asc"
			Case OrderDir.Desc
				Return "Desc"
			Case Else
				' Only the two defined values map to SQL; any other cast integer, e.g. 2, throws
				' here.
				Throw New ArgumentOutOfRangeException("d")
		End Select
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Sort direction enumeration
	'''	<list type="bullet">
	'''	<item>	Desc			Sort in descending order	</item>
	'''	<item> Asc				Sort in ascending order	</item>
	'''</list>
	''' <note type="implentnotes">
	'''	Values should be kept compatible with SortOrderEnum in forms
	''' </note>
	''' <seealso cref="OrderBy"></seealso>
	''' -
	<Serializable()> _
	Public Enum OrderDir
    ''' <summary>
    ''' Sort the column in descending order
    ''' </summary>
    [Desc]

    ''' <summary>
    ''' Sort the column in ascending order
    ''' </summary>
    [Asc]

  End Enum

#Region " Constructors "

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''  Initializes an <c>OrderByItem</c> object for use in a SQL statement.
	''' </summary>
	''' <param name="col">The <c>BaseColumn</c> to be sorted.</param>
	''' <param name="orderDirection">The sort order direction enum.</param>
	''' <remarks>
	'''   Order By Item provides a way to add a column to an <c>OrderBy</c> object and determine
	'''   the order direction of the column. 
	''' </remarks>
	''' -
	Public Sub New(ByVal col As BaseColumn, ByVal orderDirection As OrderDir)
		Me.New(col, Nothing, orderDirection)
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''  Initializes an <c>OrderByItem</c> object for use in a SQL statement.
	''' </summary>
	''' <param name="col">The <c>BaseColumn</c> to be sorted.</param>
	''' <param name="orderDirection">The sort order direction enum.</param>
	''' <param name="aliasInfo">Column alias information.</param>
	''' <remarks>
	'''   Order By Item provides a way to add a column to an <c>OrderBy</c> object and determine
	'''   the order direction of the column. 
	''' </remarks>
	''' -
	Public Sub New(ByVal col As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal orderDirection As OrderDir)
		Me.Column = col
		Me.AliasInfo = aliasInfo
		Me.OrderDirection = orderDirection
  End Sub

#End Region

#Region " Properties "


  Public Property Column() As BaseColumn
		Get
			Return Me._col
		End Get
		Set(ByVal Value As BaseColumn)
			Me._col = Value
		End Set
  End Property

	Public Property AliasInfo() As IdentifierAliasInfo
		Get
			Return Me._AliasInfo
		End Get
		Set(ByVal value As IdentifierAliasInfo)
			Me._AliasInfo = value
		End Set
	End Property

	Public Property OperationType() As SqlBuilderColumnOperation.OperationType
		Get
			Return Me._operationType
		End Get
		Set(ByVal value As SqlBuilderColumnOperation.OperationType)
			_operationType = value
		End Set
	End Property

	Public Property OrderDirection() As OrderDir
		Get
			Return Me._orderDir
		End Get
		Set(ByVal Value As OrderDir)
			Me._orderDir = Value
		End Set
	End Property


#End Region

#Region " Methods "

	''' --------------------------------------------------------------------------------
	''' <summary>
	'''	Creates a new filter instance using the serialized xml string.
	''' <remarks>
	'''	Deserializes an xml string to class instance.
	''' </remarks>
	''' -
	Public Shared Function DeSerializeFromXml(ByVal myElementStr As String) As OrderByItem

    Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

		Dim dir As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, OrderByItem.IML_TAG_ORDER_DIR)

		' Reads the first child element named "Col"; the column serializer is expected to write
		' that name.
		Dim colinfo As BaseColumn = XmlDataObjectDefinition.DeserializeColumnFromXmlElement(myElement("Col"))

    ' Only column and direction are restored; alias info and operation type take their defaults.
    Return New OrderByItem(colinfo, OrderByItem.ToOrderDir(dir))

  End Function

  Public Function SerializeToXml(ByVal name As String) As System.Xml.XmlElement
    Dim myElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)

    ' Direction is written as its enum name, the form ToOrderDir parses back.
    Dim dirElement As System.Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_ORDER_DIR, Me._orderDir.ToString())

    Dim colElement As System.Xml.XmlElement = XmlDataObjectDefinition.SerializeColumnToXmlElement(Me._col)

    myElement.AppendChild(dirElement)
    myElement.AppendChild(colElement)

    Return myElement

  End Function

#End Region

End Class

#End Region


End Namespace
