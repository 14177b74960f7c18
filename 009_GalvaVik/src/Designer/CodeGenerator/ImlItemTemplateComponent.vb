' Emits a repeater's ITEMTEMPLATE block for a table and can wrap the item in a row record control
' tag. RenderPredecessor opens ITEMTEMPLATE and, when asked, the row control tag. RenderSuccessor
' closes them in reverse order, so both calls need the same generateRecordControl value for the
' markup to balance. Both methods derive the row control name from the containing table name
' instead of storing it, which lets separate instances open and close the block.
Imports System.Web.UI

Namespace Designer.CodeGenerator

    Friend Class ImlItemTemplateComponent
        Inherits ImlBaseComponent

        Private noOfBeginTagsRendered As Integer = 0
        Private containingTableComponentName As String


        Friend Sub New(ByVal tableComponentName As String)
            containingTableComponentName = tableComponentName
        End Sub

        Protected Overrides Sub RenderStartComment()
            '' leave empty, don't want to render this for this LanrodexBaseComponent
        End Sub

        Protected Overrides Sub RenderEndComment()
            '' leave empty, don't want to render this for this LanrodexBaseComponent
        End Sub

        Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
            uiWriter.RenderBeginTag("ITEMTEMPLATE", False)

            If generateRecordControl Then
                Me.PerformUIBindingForRecordControl()
            End If
        End Sub

        Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

            If generateRecordControl Then
                ' A trailing "Cell" is cut before "Row" is appended, so "OrdersCell" and "Orders"
                ' both give "OrdersRow". The closing tag carries the same application name prefix
                ' as the tag opened in PerformUIBindingForRecordControl.
                Dim tableRowName As String = Me.containingTableComponentName + "Row"
                If Me.containingTableComponentName.EndsWith("Cell") Then
                    Dim baseTableName As String = Me.containingTableComponentName.Substring(0, Me.containingTableComponentName.Length - 4)
                    tableRowName = baseTableName + "Row"
                End If
                Me.uiWriter.WriteLine("</" + ApplicationFunctions.GetApplicationName() + ":" + tableRowName + ">")
            End If

            Me.uiWriter.WriteLine("</ITEMTEMPLATE>")
        End Sub

        Private Sub PerformUIBindingForRecordControl()
            Me.noOfBeginTagsRendered = Me.noOfBeginTagsRendered + 1
            Me.uiWriter.Indent = Me.uiWriter.Indent + 1
            Dim rowControlName As String = Me.containingTableComponentName + "Row"
            If Me.containingTableComponentName.EndsWith("Cell") Then
                Dim baseTableName As String = Me.containingTableComponentName.Substring(0, Me.containingTableComponentName.Length - 4)
                rowControlName = baseTableName + "Row"
            End If
            ' The id, runat and pass-through attributes are added before RenderBeginTag, so they
            ' land on the row control's opening tag.
            Me.AddIdAndRunat(rowControlName)
            ProcessPassthroughAttributes(rowControlName, Me.Exclusions, Nothing)
            Me.uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() + ":" + rowControlName, False)
        End Sub

    End Class

End Namespace
