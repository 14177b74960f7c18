' Carries the outcome of a build to event handlers: whether it succeeded and whether it covered
' only the current page. The constructor sets both flags, and Friend setters let code in the
' assembly change them afterwards.
Imports System

Namespace DesignerUI.Main
    Friend Class BuildCompleteEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both flags are required arguments, so every instance starts with both values set and
        ''' never relies on defaults.
        ''' </summary>
        Friend Sub New(ByVal success As Boolean, ByVal currentPageOnly As Boolean)
            Me.BuildWasSuccessful = success
            Me.BuildCurrentPageOnly = currentPageOnly
        End Sub

        Private _buildWasSuccessful As Boolean
        Friend Property BuildWasSuccessful() As Boolean
            Get
                Return _buildWasSuccessful
            End Get
            Set(ByVal value As Boolean)
                _buildWasSuccessful = value
            End Set
        End Property

        Private _builtCurrentPageOnly As Boolean
        Friend Property BuildCurrentPageOnly() As Boolean
            Get
                Return _builtCurrentPageOnly
            End Get
            Set(ByVal value As Boolean)
                _builtCurrentPageOnly = value
            End Set
        End Property
    End Class
End Namespace
