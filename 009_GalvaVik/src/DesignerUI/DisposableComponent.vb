' A named IComponent with an optional site. Dispose only raises Disposed, which is what
' ComponentContainer.Dispose triggers for each component it holds. GetHashCode returns the
' inherited hash unchanged.
Option Explicit On 
Option Strict On

Imports BaseClasses

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DesignerUI
''' <summary>
''' Summary description for Component.
''' </summary>
Partial Class DisposableComponent
    Implements System.ComponentModel.IComponent

    Private componentName As String
    Private siteValue As ISite

    Friend Sub New(ByVal Name As String)
        Me.componentName = Name
        Me.siteValue = Nothing
    End Sub

    Friend Event Disposed As EventHandler Implements System.ComponentModel.IComponent.Disposed

    Friend Overloads Sub Dispose() Implements System.IDisposable.Dispose
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = MyBase.GetHashCode
        Return hash
    End Function

    Friend Property Site() As ISite Implements IComponent.Site
        Get
            Return Me.siteValue
        End Get
        Set(ByVal Value As ISite)
            Me.siteValue = Value
        End Set
    End Property

End Class
End Namespace
