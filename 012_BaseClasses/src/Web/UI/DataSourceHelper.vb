Option Strict On
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Collections
Imports System.ComponentModel

Namespace Web.UI

   ''' <summary>
   ''' Provides some helper methods commonly used in controls that use a container as the data provider.
   ''' </summary>
   ''' <remarks></remarks>
   Friend NotInheritable Class DataSourceHelper

	  ''' <summary>
	  ''' Attempts to retrieve an enumerable collection from the data source provided
	  ''' </summary>
	  ''' <param name="dataSource"></param>
	  ''' <param name="dataMember"></param>
	  ''' <returns></returns>
	  ''' <remarks></remarks>
	  Public Shared Function GetResolvedDataSource(ByVal dataSource As Object, ByVal dataMember As String) As IEnumerable

		 ' Nothing in gives Nothing out, not an exception.
		 If dataSource Is Nothing Then
			Return Nothing
		 End If

		 ' DataSource might be a ListSource; if so, get the IList to bind against
		 If TypeOf dataSource Is IListSource Then
			Dim listSource As IListSource = CType(dataSource, IListSource)
			If Not listSource Is Nothing Then
			   Dim dataSourceAsList As IList = listSource.GetList()
			   ' A list source without nested lists, such as a DataTable, binds directly to its
			   ' own list.
			   If Not listSource.ContainsListCollection Then
				  ' DataSource is a flat list of data items
				  Return dataSourceAsList
			   End If
			   ' Nested lists are resolved only through ITypedList. Other list types fall through
			   ' to the plain IEnumerable check below.
			   If Not dataSourceAsList Is Nothing AndAlso TypeOf dataSourceAsList Is ITypedList Then
				  ' DataSource is a list contained in a collection. BaseDataListControl allows binding against a particular
				  ' list of of a collection using the DataMember value
				  '
				  ' In this case, it is expecting a collection of lists.  To get the IList to bind against,
				  ' we look for the list (on the zero-th object of the collection) whose name equals the DataMember property
				  ' that was set on the DataList.
				  Dim currentProperty As PropertyDescriptor
				  Dim propertyList As PropertyDescriptorCollection = (CType(dataSourceAsList, ITypedList)).GetItemProperties(New PropertyDescriptor() {})
				  ' If DataSource is a list of lists, then listAccessors cannot be null 
				  If propertyList Is Nothing OrElse propertyList.Count = 0 Then
					 Throw New HttpException(HttpRuntimeUtils.FormatResourceString("ListSource_Without_DataMembers"))
				  End If

				  currentProperty = Nothing
				  ' An empty or Nothing dataMember picks the first property. Otherwise the lookup
				  ' ignores case.
				  If dataMember Is Nothing OrElse dataMember.Length = 0 Then
					 ' If there is no dataMember specified, take the first one
					 currentProperty = propertyList(0)
				  Else
					 currentProperty = propertyList.Find(dataMember, True)
				  End If
				  If Not currentProperty Is Nothing Then
					 ' The member's value is read from the first item of the outer list.
					 Dim currentDataRow As Object = dataSourceAsList(0)
					 Dim currentResolvedList As Object = currentProperty.GetValue(currentDataRow)
					 If Not currentResolvedList Is Nothing AndAlso TypeOf currentResolvedList Is IEnumerable Then
						Return CType(currentResolvedList, IEnumerable)
					 End If
				  End If
				  ' Reached when the member is not found or its value is not enumerable.
				  Throw New HttpException(HttpRuntimeUtils.FormatResourceString("ListSource_Missing_DataMember", dataMember))
			   End If
			End If
		 End If
		 ' Could not find a proper IList to bind against, so simply bind against what was originally set
		 If TypeOf dataSource Is IEnumerable Then
			' Also reached by a list source whose nested lists are not typed. It then binds as
			' given if enumerable.
			Return CType(dataSource, IEnumerable)
		 End If

		 ' A source that is not enumerable yields Nothing.
		 Return Nothing

	  End Function
   End Class

End Namespace
