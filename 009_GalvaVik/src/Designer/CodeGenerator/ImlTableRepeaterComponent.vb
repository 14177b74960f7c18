' Generates an asp:Repeater element for a table with an item template nested inside it.
' InitializeState must run before rendering, because it points cdfAttributes at the containing
' table's compositor. RenderPredecessor writes the repeater's opening tag with its id and
' pass-through attributes. It then has a fresh ImlItemTemplateComponent render its opening part
' and copies that output into this writer. RenderSuccessor does the same for the closing part and
' then closes the repeater.
Imports System.Text.RegularExpressions
Imports System.Web.UI

Imports GalvaVik.Designer.Generators
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.UIBinding.CodeBlock

Namespace Designer.CodeGenerator

    Friend Class ImlTableRepeaterComponent
        Inherits ImlBaseComponent

        Private repeaterTemplates As IList = New ArrayList()
        Private containingTableComponentName As String

        Friend Sub New(ByVal tableComponentName As String, ByVal controlId As String)
            Me.containingTableComponentName = tableComponentName
            Me.controlId = controlId
            Me.BaseClassType = "Repeater"
        End Sub

        Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As ComponentDefinition)
            MyBase.InitializeState(GenTag, compDefinition)
            ' Set the base compositor as well if exists
            Me.cdfAttributes = Nothing
            If InstanceDefinition.IsCompositorExisting(Me.containingTableComponentName) Then
                Me.cdfAttributes = InstanceDefinition.GetCompositor(Me.containingTableComponentName, False)
            End If
        End Sub

        Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

            Me.AddIdAndRunat(Me.controlId)
            ' Pass-through attributes are processed with no exclusion list, whatever was passed in
            ' as exlcusions.
            Me.ProcessPassthroughAttributes(Me.controlId, Nothing, Nothing)

            Me.uiWriter.RenderBeginTag("asp:Repeater", False)

            Me.uiWriter.Indent = Me.uiWriter.Indent + 1

            Dim itemTemplate As ImlItemTemplateComponent
            itemTemplate = New ImlItemTemplateComponent(Me.containingTableComponentName)
            ' The template shares this component's instance definition but writes to its own
            ' writer, and GetUIWriterString copies that text into this one.
            itemTemplate.InitializeState(Nothing, Me.InstanceDefinition)

            itemTemplate.RenderPredecessor(Nothing, generateRecordControl)
            Me.uiWriter.WriteLine(itemTemplate.GetUIWriterString)

        End Sub

        Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

            Dim itemTemplate As ImlItemTemplateComponent
            itemTemplate = New ImlItemTemplateComponent(Me.containingTableComponentName)
            itemTemplate.InitializeState(Nothing, Me.InstanceDefinition)
            itemTemplate.RenderSuccessor(generateRecordControl)
            Me.uiWriter.WriteLine(itemTemplate.GetUIWriterString)

            Me.uiWriter.WriteLine("</asp:Repeater>")

        End Sub

        'This Function parses the String passed to it by the user and sees if the 
        'the String is white-space
        Friend Shared Function IsValidTemplateDelimiter(ByVal text As String) As Boolean
            ' Returns True only when the text contains no non-whitespace character, so "" and "
            ' \t" are valid and " x " is not. A Nothing argument makes IsMatch throw.
            Dim isNotValidDelimiterPattern As Regex = New Regex("\S")                   'output char != white-spaces
            Dim isNotValidDelimiter As Boolean = isNotValidDelimiterPattern.IsMatch(text)           'pattern matches with text
            Return Not isNotValidDelimiter
        End Function

    End Class

End Namespace
