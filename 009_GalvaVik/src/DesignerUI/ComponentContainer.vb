' Keeps components in an ArrayList in the order they were added and disposes them together.
' Dispose calls Dispose on each entry and then empties the list, so a second call disposes
' nothing. Components copies the list into a new array, so later adds and removes do not change a
' collection already returned, and an empty container yields an empty collection.
Option Explicit On 
Option Strict On

Imports System.Collections
Imports System.ComponentModel

Namespace DesignerUI
''' <summary>
''' Summary description for Container.
''' </summary>
Partial Class ComponentContainer
    Implements System.ComponentModel.IContainer

    Private componentList As ArrayList

    Friend Sub New()
        Me.componentList = New ArrayList()
    End Sub

    Friend Sub Add(ByVal layout As IComponent) Implements IContainer.Add
        Me.componentList.Add(layout)
    End Sub

    Friend Sub Add(ByVal layout As IComponent, ByVal layoutstring As String) Implements IContainer.Add
    End Sub
    Friend Overridable Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dim i As Integer
        For i = 0 To Me.componentList.Count - 1
            Dim c As IComponent = CType(Me.componentList(i), IComponent)
            c.Dispose()
        Next i
        '
        ' Clear cached components
        '
        Me.componentList.Clear()
    End Sub

    Friend Sub Remove(ByVal layout As IComponent) Implements IContainer.Remove
        ' The argument is cast to DisposableComponent, so any other component type fails the cast;
        ' only the first equal entry is removed, and later duplicates stay.
        Dim component As DisposableComponent = CType(layout, DisposableComponent)
        Dim i As Integer
        For i = 0 To Me.componentList.Count - 1

            If (component.Equals(Me.componentList(i))) Then
                Me.componentList.RemoveAt(i)
                Exit For

            End If

        Next i
    End Sub

    Friend ReadOnly Property Components() As ComponentCollection Implements IContainer.Components
        Get
            Dim t(Me.componentList.Count - 1) As IComponent
            Me.componentList.CopyTo(t)
            Return New ComponentCollection(t)
        End Get
    End Property


End Class
End Namespace
