' Lets a PropertyGrid edit a list of PropertySpec entries as if they were properties of one
' object. PropertyBag hands the grid one PropertySpecDescriptor per enabled entry. Each descriptor
' reads and writes its value through the bag's ReadValue and WriteValue, which raise GetValue and
' SetValue, so the event handlers hold the real values and a spec's own Value is not read there.
' CustomConverter expands a bag and can order its properties by PropertyOrder.
' PropertyBagTypeConverter and PropertySpecDropDownListConverter adapt that converter for nested
' bags and for fixed value lists.
Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' A set of properties described by PropertySpec entries rather than by members of a class. A
''' PropertyGrid shows and edits them through ICustomTypeDescriptor; the values are read and written
''' through OnGetValue and OnSetValue, which raise GetValue and SetValue.
''' </summary>
Public Class PropertyBag
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' When True, the grid shows in bold every property whose value differs from its default.
    ''' </summary>
    Public Shared Property DisplayBoldForNonDefaultValue() As Boolean

    ''' <summary>
    ''' The order of this list is the order of the descriptors, unless CustomConverter sorts them
    ''' again.
    ''' </summary>
    Private ReadOnly _properties As New PropertySpecCollection

    ''' <summary>
    ''' A GetValue handler must set e.Value; if none does, ReadValue returns Nothing.
    ''' </summary>
    Public Event GetValue As PropertySpecEventHandler
    Public Event SetValue As PropertySpecEventHandler

    Public ReadOnly Property Properties() As PropertySpecCollection
        Get
            Return _properties
        End Get
    End Property

    Protected Overridable Sub OnGetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent GetValue(Me, e)
    End Sub

    Protected Overridable Sub OnSetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent SetValue(Me, e)
    End Sub

    ''' <summary>
    ''' The args start with Value Nothing and give back whatever the handlers put there.
    ''' </summary>
    Friend Function ReadValue(ByVal spec As PropertySpec) As Object
        Dim e As New PropertySpecEventArgs(spec, Nothing)
        OnGetValue(e)
        Return e.Value
    End Function

    Friend Sub WriteValue(ByVal spec As PropertySpec, ByVal value As Object)
        ' The bag stores nothing itself, so without a SetValue handler the new value is lost.
        OnSetValue(New PropertySpecEventArgs(spec, value))
    End Sub

    ''' <summary>
    ''' Finds a type by name, also among the types of this library (names written without assembly).
    ''' </summary>
    Friend Shared Function FindType(ByVal typeName As String) As Type
        If String.IsNullOrEmpty(typeName) Then Return Nothing
        ' Type.GetType with a name that has no assembly part searches only the calling assembly
        ' and mscorlib. The second lookup covers types of this library, and the result is Nothing
        ' when both lookups fail.
        Dim t As Type = Type.GetType(typeName)
        If t Is Nothing Then t = GetType(PropertyBag).Assembly.GetType(typeName)
        Return t
    End Function

#Region "ICustomTypeDescriptor"

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Passing True makes TypeDescriptor describe the class itself rather than call back into
        ' this ICustomTypeDescriptor.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        ' A new CustomConverter lets the grid expand the bag and apply PropertyOrder.
        Return New CustomConverter
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return Nothing
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' An empty filter array rejects nothing, so every entry that passes the feature check is
        ' returned.
        Return GetProperties(New Attribute() {})
    End Function

    ''' <summary>
    ''' One descriptor per entry that matches the filter attributes and whose feature is enabled.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim descriptors As New List(Of PropertyDescriptor)
        For Each spec As PropertySpec In _properties
            Dim attrs As New ArrayList
            ' The entry's own attributes come first, and the ones derived from its fields are
            ' added after them.
            If spec.Attributes IsNot Nothing Then attrs.AddRange(spec.Attributes)
            If spec.Category IsNot Nothing Then attrs.Add(New CategoryAttribute(spec.Category))
            If spec.Description IsNot Nothing Then attrs.Add(New DescriptionAttribute(spec.Description))
            If spec.DisplayName IsNot Nothing Then attrs.Add(New DisplayNameAttribute(spec.DisplayName))
            ' A Browsable False entry still gets a descriptor. The grid's BrowsableAttribute.Yes
            ' filter then fails on it, because the collection holds No, while entries without the
            ' attribute match Yes as its default.
            If Not spec.Browsable Then attrs.Add(BrowsableAttribute.No)
            If spec.ReadOnlyProperty Then attrs.Add(ReadOnlyAttribute.Yes)
            If Not String.IsNullOrEmpty(spec.FeatureKey) Then attrs.Add(New FeatureEnableAttribute(spec.FeatureKey))
            ' The editor is given by type name with UITypeEditor as its base, and it is resolved
            ' only when the grid asks for it.
            If Not String.IsNullOrEmpty(spec.EditorTypeName) Then attrs.Add(New EditorAttribute(spec.EditorTypeName, GetType(UITypeEditor)))
            Dim pd As New PropertySpecDescriptor(spec, Me, CType(attrs.ToArray(GetType(Attribute)), Attribute()))
            ' An entry must pass the feature check and contain every filter attribute; one missing
            ' filter drops it.
            Dim matches As Boolean = SharedUtils.IsFeatureEnable(pd)
            If attributes IsNot Nothing Then
                For Each filter As Attribute In attributes
                    If Not pd.Attributes.Contains(filter) Then matches = False
                Next
            End If
            If matches Then descriptors.Add(pd)
        Next
        Return New PropertyDescriptorCollection(descriptors.ToArray())
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Descriptors get the bag as their component, although they use their own bag reference
        ' and ignore the component.
        Return Me
    End Function

#End Region

End Class

''' <summary>
''' Describes one property of a PropertyBag. Type, editor and converter are given as types or as
''' type names. A Nothing value starts the property at its default value.
''' </summary>
Public Class PropertySpec

    Public Property Name() As String
    Public Property TypeName() As String
    Public Property Category() As String
    Public Property Description() As String
    Public Property DefaultValue() As Object
    ''' <summary>
    ''' The constructors set this; descriptors never read it, since values come from the bag's
    ''' events.
    ''' </summary>
    Public Property Value() As Object
    Public Property EditorTypeName() As String
    Public Property ConverterTypeName() As String
    Public Property DisplayName() As String
    Public Property FeatureKey() As String
    ''' <summary>
    ''' When CustomConverter sorts, lower numbers come first. Descriptors that are not PropertySpec
    ''' descriptors count as 0.
    ''' </summary>
    Public Property PropertyOrder() As Integer
    Public Property ReadOnlyProperty() As Boolean
    Public Property Browsable() As Boolean = True
    ''' <summary>Further attributes the grid sees on the property.</summary>
    Public Property Attributes() As ArrayList
    ''' <summary>The descriptors left out when the property was read from an object.</summary>
    Public Property ObjectFlag() As ArrayList
    Public Property ValueDescriptor() As ValueDescriptor
    ''' <summary>The display values a drop-down list offers.</summary>
    Public Property ValueList() As ArrayList

    ''' <summary>
    ''' Leaves DefaultValue and Value Nothing, PropertyOrder 0 and Browsable True.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal typeName As String, ByVal category As String, ByVal description As String)
        Me.Name = name
        Me.TypeName = typeName
        Me.Category = category
        Me.Description = description
    End Sub

    Public Sub New(ByVal name As String, ByVal typeName As String, ByVal category As String, ByVal description As String, _
                   ByVal defaultValue As Object, ByVal value As Object, ByVal editorTypeName As String, ByVal converterTypeName As String, _
                   Optional ByVal featureKey As String = Nothing)
        Me.New(name, typeName, category, description)
        Me.DefaultValue = defaultValue
        Me.Value = If(value, defaultValue)
        Me.EditorTypeName = editorTypeName
        Me.ConverterTypeName = converterTypeName
        Me.FeatureKey = featureKey
    End Sub

    Public Sub New(ByVal name As String, ByVal typeName As String, ByVal category As String, ByVal description As String, _
                   ByVal defaultValue As Object, ByVal value As Object, ByVal editorTypeName As String, ByVal converterTypeName As String, _
                   ByVal propertyOrder As Integer, Optional ByVal featureKey As String = Nothing)
        Me.New(name, typeName, category, description, defaultValue, value, editorTypeName, converterTypeName, featureKey)
        Me.PropertyOrder = propertyOrder
    End Sub

    Public Sub New(ByVal name As String, ByVal typeName As String, ByVal category As String, ByVal description As String, _
                   ByVal defaultValue As Object, ByVal value As Object, Optional ByVal editorTypeName As String = Nothing, _
                   Optional ByVal converterTypeName As String = Nothing, Optional ByVal propertyOrder As UInteger = 0)
        ' CInt throws OverflowException for an order above Integer.MaxValue.
        Me.New(name, typeName, category, description, defaultValue, value, editorTypeName, converterTypeName, CInt(propertyOrder))
    End Sub

    Public Sub New(ByVal name As String, ByVal type As Type, Optional ByVal category As String = Nothing, Optional ByVal description As String = Nothing, _
                   Optional ByVal defaultValue As Object = Nothing, Optional ByVal value As Object = Nothing, _
                   Optional ByVal editorTypeName As String = Nothing, Optional ByVal converterType As Type = Nothing)
        ' Stores the assembly-qualified name, so FindType resolves the type through Type.GetType
        ' whatever assembly it lives in.
        Me.New(name, type.AssemblyQualifiedName, category, description)
        Me.DefaultValue = defaultValue
        Me.Value = If(value, defaultValue)
        Me.EditorTypeName = editorTypeName
        If converterType IsNot Nothing Then Me.ConverterTypeName = converterType.AssemblyQualifiedName
    End Sub

    Public Sub New(ByVal name As String, ByVal type As Type, ByVal category As String, ByVal description As String, _
                   ByVal defaultValue As Object, ByVal value As Object, Optional ByVal editorTypeName As String = Nothing, _
                   Optional ByVal converterTypeName As String = Nothing, Optional ByVal propertyOrder As UInteger = 0)
        Me.New(name, type.AssemblyQualifiedName, category, description, defaultValue, value, editorTypeName, converterTypeName, CInt(propertyOrder))
    End Sub

End Class

''' <summary>
''' The entries of a PropertyBag in the order they were added.
''' </summary>
Public Class PropertySpecCollection
    Implements IEnumerable

    Private ReadOnly _items As New ArrayList

    Default Public ReadOnly Property Item(ByVal index As Integer) As PropertySpec
        Get
            Return CType(_items(index), PropertySpec)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Public Function Add(ByVal value As PropertySpec) As Integer
        ' Returns the index of the new entry, which is its place in the grid before any sorting.
        Return _items.Add(value)
    End Function

    Public Sub Remove(ByVal value As PropertySpec)
        _items.Remove(value)
    End Sub

    ''' <summary>Removes the first entry of that name.</summary>
    Public Sub Remove(ByVal name As String)
        For Each spec As PropertySpec In _items
            If spec.Name = name Then
                ' Returning at once after the removal keeps the For Each from going on over a
                ' changed ArrayList, which would throw.
                _items.Remove(spec)
                Return
            End If
        Next
    End Sub

    ''' <summary>The first entry whose name contains subString, or Nothing.</summary>
    Public Function ItemContainsString(ByVal subString As String) As PropertySpec
        For Each spec As PropertySpec In _items
            ' String.Contains compares case-sensitively, and entries whose Name is Nothing are
            ' skipped.
            If spec.Name IsNot Nothing AndAlso spec.Name.Contains(subString) Then Return spec
        Next
        Return Nothing
    End Function

    Public Sub CopyTo(ByVal array() As PropertySpec)
        ' The array must have room for Count entries, starting at index 0.
        _items.CopyTo(array)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function

End Class

''' <summary>
''' For a read, a handler fills Value; for a write, Value carries the new value to the handler.
''' </summary>
Public Class PropertySpecEventArgs
    Inherits EventArgs

    Private ReadOnly _property As PropertySpec

    Public Sub New(ByVal [property] As PropertySpec, ByVal val As Object)
        _property = [property]
        Value = val
    End Sub

    Public ReadOnly Property [Property]() As PropertySpec
        Get
            Return _property
        End Get
    End Property

    Public Property Value() As Object

End Class

''' <summary>
''' The descriptor a PropertyGrid edits a PropertySpec through.
''' </summary>
Friend Class PropertySpecDescriptor
    Inherits PropertyDescriptor

    Friend ReadOnly Spec As PropertySpec
    Private ReadOnly _bag As PropertyBag

    Public Sub New(ByVal spec As PropertySpec, ByVal bag As PropertyBag, ByVal attrs() As Attribute)
        ' The descriptor name is the spec's Name; a DisplayNameAttribute among attrs changes only
        ' what the grid shows.
        MyBase.New(spec.Name, attrs)
        Me.Spec = spec
        _bag = bag
    End Sub

    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return _bag.GetType()
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return Spec.ReadOnlyProperty
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            ' An unknown or empty type name makes the grid treat the property as a String.
            Return If(PropertyBag.FindType(Spec.TypeName), GetType(String))
        End Get
    End Property

    Public Overrides ReadOnly Property Converter() As TypeConverter
        Get
            Dim t As Type = PropertyBag.FindType(Spec.ConverterTypeName)
            If t Is Nothing Then Return MyBase.Converter
            ' Creates a new converter on each call, which needs a public parameterless
            ' constructor; with no resolvable converter type, the base converter for PropertyType
            ' is used.
            Return CType(Activator.CreateInstance(t), TypeConverter)
        End Get
    End Property

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        ' There is nothing to reset to without a default. With DefaultValue 10 and a current value
        ' of 10, Equals is True, so reset is not offered.
        Return Spec.DefaultValue IsNot Nothing AndAlso Not Spec.DefaultValue.Equals(GetValue(component))
    End Function

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return _bag.ReadValue(Spec)
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
        ' Goes through SetValue, so the bag's SetValue handler and the ValueChanged notification
        ' both run on a reset.
        SetValue(component, Spec.DefaultValue)
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        _bag.WriteValue(Spec, value)
        ' Tells listeners added through AddValueChanged that the value changed.
        OnValueChanged(component, EventArgs.Empty)
    End Sub

    ''' <summary>The grid shows a property in bold when this is True.</summary>
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        ' Object.Equals treats two Nothings as equal, so with DefaultValue Nothing only a
        ' non-Nothing value shows bold.
        Return PropertyBag.DisplayBoldForNonDefaultValue AndAlso Not Object.Equals(GetValue(component), Spec.DefaultValue)
    End Function

End Class

''' <summary>
''' Expands a PropertyBag in the grid. Unless the grid sorts alphabetically (SortType), the
''' properties come in PropertyOrder.
''' </summary>
Public Class CustomConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Shared by every converter instance, so one setting orders all bags.
    ''' </summary>
    Public Shared Property SortType() As System.Windows.Forms.PropertySort = System.Windows.Forms.PropertySort.CategorizedAlphabetical

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' For a PropertyBag this reaches its own GetProperties, with the same filter.
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
        ' Tests the Alphabetical bit. CategorizedAlphabetical (3) includes Alphabetical (1), so
        ' the default setting keeps the bag's order, and only NoSort or Categorized sorts by
        ' PropertyOrder.
        If (SortType And System.Windows.Forms.PropertySort.Alphabetical) = System.Windows.Forms.PropertySort.Alphabetical Then
            Return props
        End If
        Dim ordered As New List(Of PropertyDescriptor)
        For Each pd As PropertyDescriptor In props
            ordered.Add(pd)
        Next
        ' List.Sort does not keep the order of equal keys, so entries with the same PropertyOrder
        ' may swap places.
        ordered.Sort(Function(a, b) OrderOf(a).CompareTo(OrderOf(b)))
        Return New PropertyDescriptorCollection(ordered.ToArray())
    End Function

    Private Shared Function OrderOf(ByVal pd As PropertyDescriptor) As Integer
        Dim specPd As PropertySpecDescriptor = TryCast(pd, PropertySpecDescriptor)
        Return If(specPd Is Nothing, 0, specPd.Spec.PropertyOrder)
    End Function

End Class

''' <summary>
''' The converter of a property whose value is itself a PropertyBag (an option group): it expands,
''' and shows no text of its own.
''' </summary>
Public Class PropertyBagTypeConverter
    Inherits CustomConverter

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' An empty string leaves the collapsed row of a nested bag blank; other conversions go to
        ' the base converter.
        If destinationType Is GetType(String) AndAlso TypeOf value Is PropertyBag Then
            Return ""
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class

''' <summary>
''' Offers the entry's ValueList as a fixed drop-down list.
''' </summary>
Public Class PropertySpecDropDownListConverter
    Inherits StringConverter

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        ' Exclusive means the grid accepts only values from the list, with no free typing.
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        ' Without a context, or for a descriptor that is not a PropertySpec descriptor, the list
        ' comes back empty.
        Dim specPd As PropertySpecDescriptor = If(context Is Nothing, Nothing, TryCast(context.PropertyDescriptor, PropertySpecDescriptor))
        If specPd Is Nothing OrElse specPd.Spec.ValueList Is Nothing Then
            Return New StandardValuesCollection(New String() {})
        End If
        Return New StandardValuesCollection(specPd.Spec.ValueList)
    End Function

End Class

''' <summary>
''' Ties a property to a feature of the enable/disable lists (SharedUtils.IsFeatureEnable).
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class FeatureEnableAttribute
    Inherits Attribute

    Private ReadOnly _featureName As String

    Public Sub New(ByVal featureName As String)
        ' The name is stored as given; an empty key never reaches here from GetProperties, which
        ' skips empty keys.
        _featureName = featureName
    End Sub

    Public ReadOnly Property FeatureName() As String
        Get
            Return _featureName
        End Get
    End Property

End Class
