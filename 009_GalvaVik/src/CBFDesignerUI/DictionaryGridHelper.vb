' Lets a PropertyGrid edit an IDictionary as if each entry were a property.
' DictionaryPropertyGridAdapter implements ICustomTypeDescriptor and, on each GetProperties call,
' enumerates the dictionary and builds one DictionaryPropertyDescriptor per key, named by the
' key's ToString. The descriptors hold the same dictionary reference and read each value from it
' on demand, so edits made through the grid land in that dictionary. An entry holding a
' KeyValuePair stands for a real object: the pair's Key supplies the property name, type and
' read-only flag, and the Value is the object read and written by reflection. Lists are summarized
' as display text, while Booleans and nested adapters pass through unchanged.
Imports System.ComponentModel

Namespace CBFDesignerUI
''' Helper class that specifies the custom type descriptor for DictionaryPropertyGridAdapter.
Friend Class DictionaryPropertyGridAdapterTypeDescriptor
  Inherits CustomTypeDescriptor

  Public Sub New(ByVal d As ICustomTypeDescriptor)
    MyBase.new(d)
  End Sub

  ''' <summary>
  ''' Ignores the attribute filter and yields the same list as the adapter's own GetProperties: one
  ''' descriptor per dictionary entry, in the dictionary's enumeration order.
  ''' </summary>
  Public Overrides Function GetProperties(ByVal attributes As System.Attribute()) As System.ComponentModel.PropertyDescriptorCollection
    Dim d As ICustomTypeDescriptor = CType(Me, ICustomTypeDescriptor)
    ' CustomTypeDescriptor forwards GetPropertyOwner to the parent given to the constructor, so
    ' that parent must resolve to a DictionaryPropertyGridAdapter or this cast throws
    ' InvalidCastException.
    Dim dictAdapter As DictionaryPropertyGridAdapter = CType(d.GetPropertyOwner(Nothing), DictionaryPropertyGridAdapter)

    ' The bound is Count - 1, so an empty dictionary gives a zero-length array and an empty
    ' collection; the dictionary must not change while the loop below enumerates it.
    Dim newProps As System.ComponentModel.PropertyDescriptor() = New PropertyDescriptor(dictAdapter._dictionary.Count - 1) {}

    Dim i As Integer = 0
    Dim oI As IDictionaryEnumerator = dictAdapter._dictionary.GetEnumerator
    While oI.MoveNext
      newProps(i) = New DictionaryPropertyDescriptor(dictAdapter._dictionary, oI.Key)
      i = i + 1
    End While

    Return New PropertyDescriptorCollection(newProps)
  End Function
End Class

''' <summary>
''' PropertyGridAdapter for the IDictionary object.
''' </summary>
Friend Class DictionaryPropertyGridAdapter
  Implements ICustomTypeDescriptor
  ''' <summary>
  ''' Every descriptor built from this adapter receives this same reference, so the grid reads and
  ''' writes the caller's dictionary directly.
  ''' </summary>
  Public _dictionary As IDictionary

  Public Sub New(ByVal d As IDictionary)
    _dictionary = d
  End Sub

  Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
    ' Passing True (noCustomTypeDesc) makes TypeDescriptor use the class's reflected metadata
    ' instead of calling back into this ICustomTypeDescriptor implementation, which would recurse.
    Return TypeDescriptor.GetConverter(Me, True)
  End Function

  Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
    Return TypeDescriptor.GetAttributes(Me, True)
  End Function

  Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
    ' Delegates with an empty attribute array, so both overloads return the same entries.
    Return GetProperties(New System.Attribute(-1) {})
  End Function

  ''' <summary>
  ''' Descriptors are rebuilt on every call, so keys added or removed since the previous call show
  ''' up at once; the attribute filter is not applied.
  ''' </summary>
  Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties

    Dim newProps As System.ComponentModel.PropertyDescriptor() = New PropertyDescriptor(_dictionary.Count - 1) {}

    Dim i As Integer = 0
    Dim oI As IDictionaryEnumerator = _dictionary.GetEnumerator
    While oI.MoveNext
      newProps(i) = New DictionaryPropertyDescriptor(_dictionary, oI.Key)
      i = i + 1
    End While

    Return New PropertyDescriptorCollection(newProps)
  End Function

  Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
    Return TypeDescriptor.GetComponentName(Me, True)
  End Function

  Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
    Return TypeDescriptor.GetClassName(Me, True)
  End Function

  Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
    Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
  End Function

  Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
    ' With no default property the grid does not preselect any entry.
    Return Nothing
  End Function

  Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
    Return Nothing
  End Function

  Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
    Return TypeDescriptor.GetEvents(Me, True)
  End Function

  Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
    Return TypeDescriptor.GetEvents(Me, attributes, True)
  End Function


  Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
    ' Returning the adapter itself is what lets DictionaryPropertyGridAdapterTypeDescriptor
    ' recover it; the descriptors never use the component argument they are given.
    Return Me
  End Function
End Class
End Namespace

''' Custom property descriptor for DictionaryPropertyGridAdapter.
Public Class DictionaryPropertyDescriptor
  Inherits PropertyDescriptor
  Public _dictionary As IDictionary
  ''' <summary>
  ''' The key this descriptor represents; every member looks up _dictionary.Item(_key) afresh
  ''' instead of caching the value.
  ''' </summary>
  Private _key As Object

  ''' <summary>
  ''' The property name comes from key.ToString, so key must not be Nothing; attr defaults to no
  ''' attributes.
  ''' </summary>
  Friend Sub New(ByVal d As IDictionary, ByVal key As Object, Optional ByVal attr() As System.Attribute = Nothing)
    MyBase.New(key.ToString, attr)
    _dictionary = d
    _key = key
  End Sub

  ''' <summary>
  ''' Takes the name and attributes from an existing descriptor instead of deriving the name from
  ''' the key.
  ''' </summary>
  Friend Sub New(ByVal d As IDictionary, ByVal attr As System.ComponentModel.PropertyDescriptor, ByVal key As Object, ByVal str As String)
    MyBase.New(attr)
    _dictionary = d
    _key = key
  End Sub

  Public Overrides ReadOnly Property PropertyType() As System.Type
    Get
      ' For a KeyValuePair entry with a non-null Key, the Key is asked late-bound for its
      ' PropertyType, so the grid sees the underlying property's type; otherwise the stored
      ' value's runtime type is used, and Object when the entry is Nothing.
      If _dictionary.Item(_key) IsNot Nothing AndAlso _dictionary.Item(_key).GetType().Name = "KeyValuePair`2" Then
        If CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Key IsNot Nothing Then
          Return _dictionary.Item(_key).Key.PropertyType
        End If
      End If

      If _dictionary.Item(_key) IsNot Nothing Then
        Return _dictionary.Item(_key).GetType()
      End If

      Return GetType(Object)
    End Get
  End Property

  Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)

    ' Only an exact KeyValuePair(Of Object, Object) takes this path: the Key's Name selects a
    ' property on the Value object, which is set by reflection, then a pair with the same Key and
    ' Value is stored back under _key.
    If _dictionary.Item(_key).GetType Is GetType(System.Collections.Generic.KeyValuePair(Of Object, Object)) Then
      Dim newTest As Object = CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Key.Name
      Call CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value.GetType.GetProperty(newTest).SetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value, value)
      Dim test As New System.Collections.Generic.KeyValuePair(Of Object, Object)(_dictionary.Item(_key).Key, CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value)
      _dictionary.Item(_key) = test
    Else
      ' Other entries change only when both the stored and the new value are Booleans and differ;
      ' for example, stored True and new False removes the key and adds it back with False.
      ' Anything else is left as is.
      If Not IsNothing(_dictionary.Item(_key)) Then

        If _dictionary.Item(_key).GetType.Name = "Boolean" Then
          Dim m As Boolean = _dictionary.Item(_key)
          If value.GetType.Name = "Boolean" Then
            Dim c As Boolean = value
            If Not m.Equals(c) Then
              _dictionary.Remove(_key)
              _dictionary.Add(_key, CBool(value))
            End If
          End If
        End If
      End If
    End If

  End Sub

  Public Overrides Function GetValue(ByVal component As Object) As Object
    ' Pairs of any type arguments match this name test, and the displayed value is the Value
    ' object's property named by the Key's Name.
    If _dictionary.Item(_key).GetType.Name = "KeyValuePair`2" Then
      Try
        Dim objProp As Object = CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Key.Name

        ' Text and PopupWindowTitle hide a default marker. For "%LANRODEX_DEFAULT%Save", the last '%'
        ' is at 12, so the substring from 13 shows "Save".
        If objProp.Equals("Text") OrElse objProp.Equals("PopupWindowTitle") Then
          Dim strText As String = CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value.GetType.GetProperty(objProp).GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value, Nothing)
          If strText.ToString.Contains("%LANRODEX_DEFAULT%") Then
            Dim indexOfPercentSign As Integer = CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value.GetType.GetProperty(objProp).GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value, Nothing).ToString.LastIndexOf("%") + 1
            Return CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value.GetType.GetProperty(objProp).GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value, Nothing).ToString.Substring(indexOfPercentSign)
          End If
        End If
        Return CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value.GetType.GetProperty(objProp).GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Value, Nothing)

      Catch exp As Exception
        ' Reflection wraps errors thrown inside the property getter in a
        ' TargetInvocationException; rethrowing the inner exception shows the getter's own error
        ' instead.
        Dim unw As Exception = exp
        If unw.InnerException Is Nothing Then
          Throw unw
        Else
          unw = unw.InnerException
          Throw unw
        End If
      End Try

    Else
      ' A list is summarized from its first element's late-bound Value string, so the list must
      ' not be empty; the marker words below are tested in order.
      If _dictionary.Item(_key).GetType.Name = "List`1" Then
        If _dictionary.Item(_key)(0).Value.ToString.Contains("Formulas") Then
          Dim splitString1 As String() = New String(0) {}
          splitString1(0) = "Formulas"
          ' Splitting on the marker separates a flag from the text: "TrueFormulas= x" gives "True"
          ' and "= x", so "= x" is shown; the placeholder text shows as "Enabled", and a first
          ' part without True shows "Disabled".
          Dim returnValue1 As String() = (_dictionary.Item(_key)(0).Value.ToString.Split(splitString1, System.StringSplitOptions.None))
          If (returnValue1(0).Contains("True")) Then
            If (returnValue1(1) = "= Please configure this control using Queries property") Then
              Return "Enabled"
            End If
            Return returnValue1(1)
          End If
          Return "Disabled"
        End If
        If _dictionary.Item(_key)(0).Value.ToString.Contains("DatabaseFormulas") Then
          Dim splitString2 As String() = New String(0) {}
          splitString2(0) = "DatabaseFormulas"
          Dim returnValue2 As String() = (_dictionary.Item(_key)(0).Value.ToString.Split(splitString2, System.StringSplitOptions.None))
          If returnValue2(0).Contains("True") Then
            Return returnValue2(1)
          End If
          Return "Disabled"
        End If
        ' The marker word is removed and the rest shown, so "StylesBold" displays "Bold".
        If _dictionary.Item(_key)(0).Value.ToString.Contains("Styles") Then
          Return _dictionary.Item(_key)(0).Value.ToString.Replace(("Styles"), "")
        End If
        ' A Code value containing True displays "Customized"; without True the checks below still
        ' run.
        If _dictionary.Item(_key)(0).Value.ToString.Contains("Code") Then
          If _dictionary.Item(_key)(0).Value.ToString.Replace(("Code"), "").Contains("True") Then
            Return "Customized"
          End If
        End If
        If _dictionary.Item(_key)(0).Value = "Page" Then
          Return ""
        End If
        ' A Query value shows a sample SELECT outline when the remainder contains Yes, and "Not
        ' Used" otherwise.
        If _dictionary.Item(_key)(0).Value.ToString.Contains("Query") Then
          Dim val As String = _dictionary.Item(_key)(0).Value.ToString
          val = val.Replace("Query", "")
          If val.Contains("Yes") Then
            Return "SELECT… FROM… WHERE…"
          Else
            Return "Not Used"
          End If
        End If
        Return ""
      End If
      ' Nested adapters and Booleans are returned unchanged; every other entry type displays as an
      ' empty string.
      If _dictionary.Item(_key).GetType.Name = "DictionaryPropertyGridAdapter" OrElse _dictionary.Item(_key).GetType.Name = "Boolean" Then
        Return _dictionary.Item(_key)
      End If
      Return ""
    End If

  End Function

  Public Overrides ReadOnly Property IsReadOnly() As Boolean
    Get
      ' A pair entry is read-only only when its Key has an IsReadOnly property returning True; all
      ' other entries are editable.
      If _dictionary.Item(_key).GetType.Name = "KeyValuePair`2" Then
        Dim pair As System.Collections.Generic.KeyValuePair(Of Object, Object) = _dictionary.Item(_key)
        Dim objProp = pair.Key.Name
        pair = _dictionary.Item(_key)
        If pair.Key.GetType.GetProperty("IsReadOnly") IsNot Nothing Then
          Dim pair2 As System.Collections.Generic.KeyValuePair(Of Object, Object) = _dictionary.Item(_key)
          Return pair2.Key.GetType.GetProperty("IsReadOnly").GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Key, Nothing)
        End If
        Return False

      Else
        Return False
      End If
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentType() As System.Type
    Get
      ' Reads the Key's ComponentType property when it has one; a pair whose Key lacks it reaches
      ' the end of the Get and so returns Nothing, as non-pair entries do.
      If _dictionary.Item(_key).GetType.Name = "KeyValuePair`2" Then
        Dim pair As System.Collections.Generic.KeyValuePair(Of Object, Object) = _dictionary.Item(_key)
        Dim objProp = pair.Key.Name
        pair = _dictionary.Item(_key)

        Dim pair2 As System.Collections.Generic.KeyValuePair(Of Object, Object)
        If pair.Key.GetType.GetProperty("ComponentType") IsNot Nothing Then
          pair2 = _dictionary.Item(_key)
          Return pair2.Key.GetType.GetProperty("ComponentType").GetValue(CType(_dictionary.Item(_key), System.Collections.Generic.KeyValuePair(Of Object, Object)).Key, Nothing)
        End If

      Else
        Return Nothing
      End If
    End Get
  End Property

  ''' <summary>
  ''' Reset is never offered, and ShouldSerializeValue returning False means the grid never marks a
  ''' value as changed from its default.
  ''' </summary>
  Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Left empty because CanResetValue always returns False.
  ''' </summary>
  Public Overrides Sub ResetValue(ByVal component As Object)
  End Sub

  Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
    Return False
  End Function
End Class
