' Lets the code generator pass over items without emitting anything. ImlUnrecognized handles iml
' changes that have no specific handling, and ImlUnboundPanelComponent is a panel whose
' code-in-front and render hooks are all empty. The build still calls both through the base
' component's render hooks, but they add no markup.
Imports System.Web.UI

Namespace Designer.CodeGenerator

    '' This class was written to handle any change made in the iml file we don't recognize yet
    Class ImlUnrecognized
        Inherits ImlBaseComponent

#Region "Properties"
        Friend Sub New()
            ' Clears BaseClassType, so this component records no base class type.
            Me.BaseClassType = Nothing
        End Sub
#End Region


#Region "Functions"

        Protected Overrides Sub RenderPrimaryTag()
            ' Keeps the base render order of predecessor then successor; both overrides below add
            ' nothing to the output.
            RenderPredecessor()
            RenderSuccessor()
        End Sub

        Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
            ' Writing an empty string leaves the output unchanged, but the cast still requires
            ' uiWriter to be an HtmlTextWriter.
            CType(Me.uiWriter, HtmlTextWriter).Write("")
        End Sub

        Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        End Sub

#End Region

    End Class

    Class ImlUnboundPanelComponent
        Inherits ImlComponent

#Region "Properties"
        Public Sub New()

        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' The body is empty, so no code-in-front is built and neither delegate is ever invoked.
        ''' </summary>
        Protected Overrides Sub CreateCodeInFront(ByVal messages As System.Collections.IList, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

        End Sub

        Protected Overrides Sub RenderPrimaryTag()
        End Sub

        Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        End Sub

        Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        End Sub

#End Region

    End Class

End Namespace
