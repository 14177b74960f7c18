' Holds three designer types: a draggable page button backed by a component attribute group, and a
' minimal component and container pair built on System.ComponentModel. PageButtonsTreeObject keeps
' the button name, its attribute group, a drop flag and an object type, and derives its GEN tag
' from the group's Type attribute. LayoutContainer stores components in an ArrayList. Its Dispose
' calls each component's Dispose, which for LayoutComponent raises Disposed, and then empties the
' list.
Imports BaseClasses.Data
Imports GalvaVik.Designer
Namespace DesignerUI
Partial Friend Class PageButtonsTreeObject
    Inherits DragNDropObject

    Private _ButtonPrototypeobjectType As String = "PageButton"
    Private _cag As Cdf.ComponentAttributeGroup
    Private _name As String
    Private _canDrop As Boolean
    Private _objType As String

    Sub New(ByVal buttonName As String, ByVal cag As Cdf.ComponentAttributeGroup, ByVal canDrop As Boolean, ByVal objType As String)
        _cag = cag
        _name = buttonName
        _canDrop = canDrop
        _objType = objType
    End Sub

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Names() As String()
        Get
            Return New String() {_name}
        End Get
    End Property

    Friend ReadOnly Property CAG() As Cdf.ComponentAttributeGroup
        Get
            Return _cag
        End Get
    End Property

    ''' <summary>
    ''' A page button is tied to no field, table or alias, so this property and TableName and
    ''' TableAliasName return Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property FieldName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
        Return _canDrop
    End Function

    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "PageButtons"
        End Get
    End Property

    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Dim buttonTag As String = ""
            ' A present, non-blank Type attribute becomes the tag name after trimming. For
            ' example, Type " LINKBUTTON " with name SaveButton gives <GEN:LINKBUTTON
            ' Name="SaveButton" />. Otherwise the tag is GEN:BUTTON.
            If _cag.IsAttributePresent("Type") AndAlso Not _cag.GetAttribute("Type", Nothing).Trim() = "" Then
                buttonTag = "<GEN:" + _cag.GetAttribute("Type", Nothing).Trim() + " Name=""" + _name + """ />"
            Else
                buttonTag = "<GEN:BUTTON Name=""" + _name + """ />"
            End If
            Return New String() {buttonTag}
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableAliasName() As String
        Get
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property ObjType() As String
        Get
            Return _objType
        End Get
    End Property

    Friend Function Clone() As PageButtonsTreeObject
        Dim returnTreeObject As PageButtonsTreeObject
        ' Passes a clone of the attribute group rather than the same instance, and copies the
        ' name, drop flag and object type unchanged.
        returnTreeObject = New PageButtonsTreeObject(Me.Name, Me.CAG.Clone, _canDrop, _objType)
        Return returnTreeObject
    End Function

    Friend ReadOnly Property ButtonPrototypeObjectType() As String
        Get
            Return _ButtonPrototypeobjectType
        End Get
    End Property

End Class


Partial Friend Class LayoutComponent
    Implements System.ComponentModel.IComponent

    Private m_curISBNSite As System.ComponentModel.ISite
    Private title As String
    Friend Event Disposed As System.EventHandler Implements System.ComponentModel.IComponent.Disposed

    ''' <summary>
    ''' The site starts as Nothing and is set only through the Site property.
    ''' </summary>
    Friend Sub New(ByVal Name As String)
        title = Name
        m_curISBNSite = Nothing
    End Sub

    Friend Sub Dispose() Implements System.ComponentModel.IComponent.Dispose
        RaiseEvent Disposed(Me, System.EventArgs.Empty)
    End Sub

    Friend Property Site() As System.ComponentModel.ISite Implements System.ComponentModel.IComponent.Site
        Get
            Return m_curISBNSite
        End Get
        Set(ByVal Value As System.ComponentModel.ISite)
            m_curISBNSite = Value
        End Set
    End Property

    Public Overrides Function GetHashCode() As Integer
        Dim hashCode As Integer
        hashCode = MyBase.GetHashCode()
        Return hashCode
    End Function
End Class

''' <summary>
''' Container for layout components.  The names of
''' the components are optional.
''' </summary>
Friend Class LayoutContainer
    Implements System.ComponentModel.IContainer
    Dim layoutList As ArrayList

    Friend Sub New()
        layoutList = New ArrayList
    End Sub

    Friend Overloads Sub Add(ByVal layout As System.ComponentModel.IComponent) Implements System.ComponentModel.IContainer.Add
        layoutList.Add(layout)
    End Sub

    Friend Overloads Sub Add(ByVal layout As System.ComponentModel.IComponent, ByVal layoutstring As String) Implements System.ComponentModel.IContainer.Add
        'do nothing

    End Sub

    ''' <summary>
    ''' Disposes the components in insertion order, then clears the list so the container no longer
    ''' holds disposed components.
    ''' </summary>
    Friend Overridable Overloads Sub Dispose() Implements System.ComponentModel.IContainer.Dispose
        Dim i As Integer
        Dim layout As System.ComponentModel.IComponent
        For i = 0 To layoutList.Count - 1
            layout = CType(layoutList.Item(i), System.ComponentModel.IComponent)
            layout.Dispose()
        Next
        layoutList.Clear()
    End Sub

    ''' <summary>
    ''' The argument must be a LayoutComponent or the cast throws. Only the first entry equal to it
    ''' by Equals is removed, and a component not in the list leaves it unchanged.
    ''' </summary>
    Friend Sub Remove(ByVal layout As System.ComponentModel.IComponent) Implements System.ComponentModel.IContainer.Remove
        Dim localControl As LayoutComponent = CType(layout, LayoutComponent)
        Dim i As Integer
        For i = 0 To layoutList.Count - 1
            If localControl.Equals(layoutList.Item(i)) Then
                layoutList.RemoveAt(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the list into a new array on every read. An empty list gives Dim c(-1), a zero-length
    ''' array, and later Add or Remove calls do not change an array already returned.
    ''' </summary>
    Friend ReadOnly Property Components() As System.ComponentModel.ComponentCollection Implements System.ComponentModel.IContainer.Components
        Get
            Dim c(layoutList.Count - 1) As System.ComponentModel.IComponent
            layoutList.CopyTo(c)
            Return New System.ComponentModel.ComponentCollection(c)
        End Get
    End Property

End Class

End Namespace
