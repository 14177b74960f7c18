' Stand-in for href.Controls.PropGridEx.PropertyGridEx: a Windows Forms PropertyGrid that can hide
' properties by name (HiddenProperties) and draw a flat toolbar (DrawFlat). While an object is
' shown, a type description provider registered for that object alone leaves the hidden
' properties out of its property list. PropertyValueChanged gives the value the item had before
' the edit as OldValue (Mono's grid gives the new value there): the grid keeps the value of the
' item selected for editing, and of the item last changed. Text typed for a property declared As
' Object is converted through the property's converter (Mono's grid stores the text as typed);
' text the converter refuses is refused with the grid's message, and the value before is put back.

Namespace Controls.PropGridEx

    Public Class PropertyGridEx
        Inherits PropertyGrid

        Private _hiddenProperties As String() = New String() {}
        Private _selectedObject As Object
        Private _provider As HidingProvider
        Private _itemBefore As String
        Private _valueBefore As Object

        Public Property DrawFlat() As Boolean
            Get
                Return DrawFlatToolbar
            End Get
            Set(ByVal value As Boolean)
                DrawFlatToolbar = value
            End Set
        End Property

        ''' <summary>Names of the properties the grid leaves out.</summary>
        Public Property HiddenProperties() As String()
            Get
                Return _hiddenProperties
            End Get
            Set(ByVal value As String())
                _hiddenProperties = If(value, New String() {})
                ShowSelected(_selectedObject)
            End Set
        End Property

        Public Shadows Property SelectedObject() As Object
            Get
                Return _selectedObject
            End Get
            Set(ByVal value As Object)
                ShowSelected(value)
            End Set
        End Property

        ''' <summary>Moves the hiding provider to the object shown and shows it.</summary>
        Private Sub ShowSelected(ByVal value As Object)
            If _provider IsNot Nothing Then
                TypeDescriptor.RemoveProvider(_provider, _selectedObject)
                _provider = Nothing
            End If
            _selectedObject = value
            If value IsNot Nothing AndAlso _hiddenProperties.Length > 0 Then
                _provider = New HidingProvider(TypeDescriptor.GetProvider(value), _hiddenProperties)
                TypeDescriptor.AddProvider(_provider, value)
            End If
            MyBase.SelectedObject = value
            Refresh()
            Remember(SelectedGridItem)
        End Sub

        Protected Overrides Sub OnSelectedGridItemChanged(ByVal e As SelectedGridItemChangedEventArgs)
            Remember(e.NewSelection)
            MyBase.OnSelectedGridItemChanged(e)
        End Sub

        Protected Overrides Sub OnPropertyValueChanged(ByVal e As PropertyValueChangedEventArgs)
            Dim oldValue As Object = e.OldValue
            If e.ChangedItem IsNot Nothing AndAlso ItemPath(e.ChangedItem) = _itemBefore Then oldValue = _valueBefore
            If Not Converted(e.ChangedItem, oldValue) Then Return
            MyBase.OnPropertyValueChanged(New PropertyValueChangedEventArgs(e.ChangedItem, oldValue))
            Remember(e.ChangedItem)
        End Sub

        ''' <summary>Converts text typed for a property declared As Object through its converter; False when the
        ''' converter refuses it: the message is shown and the value before the edit put back.</summary>
        Private Function Converted(ByVal item As GridItem, ByVal oldValue As Object) As Boolean
            Dim context As ITypeDescriptorContext = TryCast(item, ITypeDescriptorContext)
            If context Is Nothing OrElse Not TypeOf item.Value Is String OrElse item.PropertyDescriptor.PropertyType IsNot GetType(Object) _
                OrElse Not item.PropertyDescriptor.Converter.CanConvertFrom(context, GetType(String)) Then Return True
            Try
                Dim value As Object = item.PropertyDescriptor.Converter.ConvertFromString(context, CStr(item.Value))
                If Not Equals(value, item.Value) Then item.PropertyDescriptor.SetValue(context.Instance, value)
                Return True
            Catch ex As Exception
                item.PropertyDescriptor.SetValue(context.Instance, oldValue)
                Refresh()
                MessageBox.Show(Me, "Property value is not valid." & Environment.NewLine & Environment.NewLine & ex.Message, "Properties Window", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

        ''' <summary>Keeps an item's value as it is now, to be given as the value before its next edit.</summary>
        Private Sub Remember(ByVal item As GridItem)
            _itemBefore = ItemPath(item)
            _valueBefore = If(item Is Nothing, Nothing, item.Value)
        End Sub

        ''' <summary>The labels from the grid's root down to the item.</summary>
        Private Shared Function ItemPath(ByVal item As GridItem) As String
            If item Is Nothing Then Return Nothing
            If item.Parent Is Nothing Then Return item.Label
            Return ItemPath(item.Parent) & "/" & item.Label
        End Function

        Private Class HidingProvider
            Inherits TypeDescriptionProvider

            Private ReadOnly _hidden As String()

            Public Sub New(ByVal parent As TypeDescriptionProvider, ByVal hidden As String())
                MyBase.New(parent)
                _hidden = hidden
            End Sub

            Public Overrides Function GetTypeDescriptor(ByVal objectType As Type, ByVal instance As Object) As ICustomTypeDescriptor
                Return New HidingDescriptor(MyBase.GetTypeDescriptor(objectType, instance), _hidden)
            End Function

        End Class

        Private Class HidingDescriptor
            Inherits CustomTypeDescriptor

            Private ReadOnly _hidden As String()

            Public Sub New(ByVal parent As ICustomTypeDescriptor, ByVal hidden As String())
                MyBase.New(parent)
                _hidden = hidden
            End Sub

            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return Filter(MyBase.GetProperties())
            End Function

            Public Overrides Function GetProperties(ByVal attributes As Attribute()) As PropertyDescriptorCollection
                Return Filter(MyBase.GetProperties(attributes))
            End Function

            Private Function Filter(ByVal properties As PropertyDescriptorCollection) As PropertyDescriptorCollection
                Dim shown As New List(Of PropertyDescriptor)
                For Each pd As PropertyDescriptor In properties
                    If Array.IndexOf(_hidden, pd.Name) < 0 Then shown.Add(pd)
                Next
                Return New PropertyDescriptorCollection(shown.ToArray(), True)
            End Function

        End Class

    End Class

End Namespace
