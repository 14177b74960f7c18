Imports System
Imports System.Web.UI
Imports GalvaVik.Designer.LayoutDefinition
Imports GalvaVik.Designer.ComponentDefinition
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer.MigrationCodeGenerator
''' <summary>
''' Renders an asp:Label. Its Text is resolved from the layout, and a default-display-name marker is
''' expanded.
''' </summary>
Class ImlLabelComponent
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "Label"
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      Dim fieldLabelText As String = Nothing
      If Me.cdfAttributes.IsPropertyExists("Text", True) Then
         ' If the text comes from cbf, then the text is stored
         ' in the resolved form.  We need to convert it back to the 'interim' form
         ' when rendering out the interim layout file.
         fieldLabelText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
         ' This function checks in the field is of the form %IS_DEFAULT% and if so converts it 
         ' into the parseable form
         fieldLabelText = ImlLiteral.ParseFieldLabelText(fieldLabelText, Me, Me.cdfAttributes.TableName)
      End If
      AddIdAndRunat(Me.controlId)
      If Not IsNothing(fieldLabelText) Then
         uiWriter.AddAttribute("Text", fieldLabelText, True)
      End If
      ' Text and CommandName are excluded from passthrough, so Text is written only once and the
      ' label never carries a CommandName.
      Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions(New String() {"Text", "CommandName"}), Nothing)
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

   End Sub

   '
   ' The field labels in layout file might be replaced by the columns display name, based on the choice
   ' we have provided. If our choice is to use our default value in database file as the display name
   ' then we replace the original value with a 'special value' in layout file, and during the layout
   ' migration we parse the special value to retrieve and use the database default value.
   '
   ' The special value is of the form: %LANRODEX_DEFAULT%TableName%ColumnName%, i.e. we begin the value
   ' with '%LANRODEX_DEFAULT%' followed by table name and column name, and put a '%' in between.
   '
   Friend Shared Function ParseFieldLabelText(ByVal fieldLabelText As String, ByVal requester As ImlComponent, Optional ByVal cbfTableName As String = "") As String

      ' Example: "%LANRODEX_DEFAULT%Orders%ShipDate%" yields table "Orders" and column "ShipDate". The
      ' text must not be Nothing.
      Const defaultValiDatorErrorDisplaySignature As String = "%LANRODEX_DEFAULT%"
      ' Text without the marker prefix is returned unchanged.
      If Not fieldLabelText.StartsWith(defaultValiDatorErrorDisplaySignature) Then
         Return fieldLabelText
      Else
         ' Special form of default text is present, parse for table and column name

         Dim substrings() As String = fieldLabelText.Substring(defaultValiDatorErrorDisplaySignature.Length).Split("%".ToCharArray)
         ' Both segments must follow the marker. With fewer, substrings(1) is out of range.
         Dim tableName As String = substrings(0)
         Dim columnName As String = substrings(1)

         ' The cbf will use the table name to replace the column name, but
         ' for the primary column, the cbf will not replace the table name
         If Not String.IsNullOrEmpty(cbfTableName) Then
            ' A non-empty cbfTableName overrides the table named in the marker.
            tableName = cbfTableName
         End If

         ' Got table and column name, retrieve the column definition and
         ' get the display name

         Dim tableLoader As TableDefinitionLoader = requester.GetTableLoader()
         Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableName)

         Dim columnDef As BaseClasses.Data.BaseColumn = tableDef.ColumnList.GetByAnyName(columnName)

         ' The result is the column's Name property; the table and column must both resolve.
         Return columnDef.Name
      End If

   End Function
End Class
End Namespace
