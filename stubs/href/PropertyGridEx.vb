' Stand-in for href.Controls.PropGridEx.PropertyGridEx: a Windows Forms PropertyGrid that can hide
' properties by name (HiddenProperties) and draw a flat toolbar (DrawFlat). A hidden property is
' left out by showing the object through a type descriptor that lists the other properties and
' reads and writes them on the object itself.

Namespace Controls.PropGridEx

    Public Class PropertyGridEx
        Inherits PropertyGrid

        Private _hiddenProperties As String() = New String() {}
        Private _selectedObject As Object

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
                ShowSelected()
            End Set
        End Property

        ''' <summary>The object shown (not the descriptor that hides its properties).</summary>
        Public Shadows Property SelectedObject() As Object
            Get
                Return _selectedObject
            End Get
            Set(ByVal value As Object)
                _selectedObject = value
                ShowSelected()
            End Set
        End Property

        Private Sub ShowSelected()
            If _selectedObject Is Nothing OrElse _hiddenProperties.Length = 0 Then
                MyBase.SelectedObject = _selectedObject
            Else
                MyBase.SelectedObject = New HidingDescriptor(_selectedObject, _hiddenProperties)
            End If
        End Sub

        ''' <summary>Lists the object's properties but the hidden ones.</summary>
        Private Class HidingDescriptor
            Inherits CustomTypeDescriptor

            Friend ReadOnly Owner As Object
            Private ReadOnly _hidden As String()

            Public Sub New(ByVal owner As Object, ByVal hidden As String())
                MyBase.New(TypeDescriptor.GetProvider(owner).GetTypeDescriptor(owner))
                Me.Owner = owner
                _hidden = hidden
            End Sub

            Public Overrides Function GetProperties() As PropertyDescriptorCollection
                Return Filter(MyBase.GetProperties())
            End Function

            Public Overrides Function GetProperties(ByVal attributes As Attribute()) As PropertyDescriptorCollection
                Return Filter(MyBase.GetProperties(attributes))
            End Function

            Public Overrides Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object
                Return Owner
            End Function

            Private Function Filter(ByVal properties As PropertyDescriptorCollection) As PropertyDescriptorCollection
                Dim shown As New List(Of PropertyDescriptor)
                For Each pd As PropertyDescriptor In properties
                    If Array.IndexOf(_hidden, pd.Name) < 0 Then shown.Add(New OwnerPropertyDescriptor(pd))
                Next
                Return New PropertyDescriptorCollection(shown.ToArray(), True)
            End Function

        End Class

        ''' <summary>A property read and written on the object behind a HidingDescriptor.</summary>
        Private Class OwnerPropertyDescriptor
            Inherits PropertyDescriptor

            Private ReadOnly _inner As PropertyDescriptor

            Public Sub New(ByVal inner As PropertyDescriptor)
                MyBase.New(inner)
                _inner = inner
            End Sub

            Private Shared Function OwnerOf(ByVal component As Object) As Object
                Dim descriptor As HidingDescriptor = TryCast(component, HidingDescriptor)
                Return If(descriptor Is Nothing, component, descriptor.Owner)
            End Function

            Public Overrides ReadOnly Property ComponentType() As Type
                Get
                    Return _inner.ComponentType
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return _inner.IsReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType() As Type
                Get
                    Return _inner.PropertyType
                End Get
            End Property

            Public Overrides ReadOnly Property Converter() As TypeConverter
                Get
                    Return _inner.Converter
                End Get
            End Property

            Public Overrides Function GetEditor(ByVal editorBaseType As Type) As Object
                Return _inner.GetEditor(editorBaseType)
            End Function

            Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
                Return _inner.CanResetValue(OwnerOf(component))
            End Function

            Public Overrides Function GetValue(ByVal component As Object) As Object
                Return _inner.GetValue(OwnerOf(component))
            End Function

            Public Overrides Sub ResetValue(ByVal component As Object)
                _inner.ResetValue(OwnerOf(component))
            End Sub

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                _inner.SetValue(OwnerOf(component), value)
            End Sub

            Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
                Return _inner.ShouldSerializeValue(OwnerOf(component))
            End Function

        End Class

    End Class

End Namespace
