' Builds an asp:Repeater for a table from templates collected through AddTemplate before
' rendering. RenderPrimaryTag creates an ImlItemTemplateComponent for each template, initializes
' it with that element and the shared instance definition, and renders it into the same writer
' between the repeater's tags. Item and alternating-item templates wrap their children in a row
' control named after the containing table, counted so that each opened row tag is closed before
' the template ends.
Imports System.Xml
Imports GalvaVik.Designer.Cdf
Imports System.Text.RegularExpressions

Namespace Designer.MigrationCodeGenerator

  Friend Class ImlTableRepeaterComponent
    Inherits ImlComponent

    Private repeaterTemplates As IList = New ArrayList()
    Private containingTableComponentName As String

    Friend Sub New(ByVal tableComponentName As String, ByVal controlId As String)
      Me.containingTableComponentName = tableComponentName
      Me.ControlId = controlId
      BaseClassType = "Repeater"
    End Sub

    Friend Overrides Sub InitializeState(ByVal imlElement As System.Xml.XmlElement, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition)
      MyBase.InitializeState(imlElement, compDefinition)
      ' Attributes come from the containing table's compositor instead of this component's
      ' definition; with no such compositor CdfAttributes stays Nothing.
      CdfAttributes = Nothing
      If InstanceDefinition.IsCompositorExisting(containingTableComponentName) Then
        CdfAttributes = InstanceDefinition.GetCompositor(containingTableComponentName, False)
      End If
    End Sub

    Friend Sub AddTemplate(ByVal template As XmlElement)
      repeaterTemplates.Add(template)
      ' The last template added becomes the layout element.
      InstanceLayoutElement = template
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      Me.AddIdAndRunat(Me.ControlId)
      Me.ProcessPassthroughAttributes(Me.ControlId, Nothing, Nothing)
      Me.uiWriter.RenderBeginTag("asp:Repeater", True)

      Me.uiWriter.Indent += 1
      ' Templates render in the order they were added, each through a new component.
      For Each template As System.Xml.XmlElement In Me.repeaterTemplates
        Dim subPanel As ImlItemTemplateComponent = New ImlItemTemplateComponent(containingTableComponentName)
        subPanel.InitializeState(template, Me.InstanceDefinition)
        subPanel.RenderTags(Me.uiWriter)
      Next
      Me.uiWriter.Indent -= 1
      Me.uiWriter.RenderEndTag(True)

    End Sub

    Friend Overrides Function IsBindingExisting() As Boolean
      Return True
    End Function

    'hook for the template delimiter i.e. the white spaces.
    'If the delimiter is not matched by this function (the case as of t8.0)
    '  the whitespaces become a new line.
    Friend Shared Function IsValidTemplateDelimiter(ByVal text As String) As Boolean
      ' \S matches any non-whitespace character, so only empty or all-whitespace text is a valid
      ' delimiter, e.g. "  " gives True and " x " gives False.
      Dim re As Regex = New Regex("\S")
      Dim ret As Boolean = re.IsMatch(text)
      Return Not ret
    End Function


  End Class

  Friend Class ImlItemTemplateComponent
    Inherits ImlComponent

    ''' <summary>
    ''' Counts row tags opened by PerformUIBindingForRecordControl that RenderPrimaryTag still has
    ''' to close.
    ''' </summary>
    Private noOfBeginTagsRendered As Integer = 0
    Private containingTableComponentName As String

    Friend Sub New(ByVal tableComponentName As String)
      containingTableComponentName = tableComponentName
    End Sub
    Protected Overrides Sub RenderStartComment()
      'Do Nothing so that no <!-- IML --> comment is rendered as this will be rendered by table repeater component
    End Sub
    Protected Overrides Sub RenderEndComment()
      'Do Nothing
    End Sub

    Friend Overrides Function IsBindingExisting() As Boolean
      Return True
    End Function

    ' "Editor Tag" for  ImlItemTemplateComponent into ItemTemplate
    Protected Overrides Sub RenderPrimaryTag()
      ' Element names are matched in invariant upper case; a name outside these five opens no
      ' template tag.
      Dim uppercaseTag As String = Me.InstanceLayoutElement.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
      Select Case uppercaseTag
        Case "ITEMTEMPLATE"
          Me.uiWriter.RenderBeginTag("ITEMTEMPLATE", True)
          PerformUIBindingForRecordControl()
        Case "ALTERNATINGITEMTEMPLATE"
          Me.uiWriter.RenderBeginTag("ALTERNATINGITEMTEMPLATE", True)
          PerformUIBindingForRecordControl()
        Case "SEPARATORTEMPLATE"
          Me.uiWriter.RenderBeginTag("SEPARATORTEMPLATE", True)
        Case "HEADERTEMPLATE"
          Me.uiWriter.RenderBeginTag("HEADERTEMPLATE", True)
        Case "FOOTERTEMPLATE"
          Me.uiWriter.RenderBeginTag("FOOTERTEMPLATE", True)

      End Select
      RenderChildTags()
      ' Closes each opened row tag and removes the indent it added, before the template's own end
      ' tag.
      While noOfBeginTagsRendered > 0
        uiWriter.RenderEndTag(True)
        uiWriter.Indent -= 1
        noOfBeginTagsRendered -= 1
      End While
      uiWriter.RenderEndTag(True)
    End Sub

    Private Sub PerformUIBindingForRecordControl()
      noOfBeginTagsRendered += 1
      Me.uiWriter.Indent += 1
      ' The row control is named after the table plus "Row", e.g. "Orders" gives "OrdersRow", and
      ' its tag carries the application name as prefix.
      Dim MigratedRowControlName As String = containingTableComponentName + "Row"
      Me.AddIdAndRunat(MigratedRowControlName)
      Me.ProcessPassthroughAttributes(MigratedRowControlName, Exclusions, Nothing)
      uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() + ":" + MigratedRowControlName, True)
    End Sub

  End Class

End Namespace
