' Generates the markup for a category filter. It writes an "All" link button and label, then, for
' each column listed in the comma-separated Fields property, a drop-down label, a drop-down list,
' a link button and two labels, and it closes each group with a separator literal. Columns are
' found in the table named by InternalUse:Table through the cached "primary" table definition
' loader. Display names come from the currently linked schema definition of the same table. Each
' control ID joins controlId, the column identifier and a fixed suffix for that kind of control,
' and every control is written with Visible set to False.
Imports System
Imports System.Collections
Imports System.Web.UI

Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer.SchemaManagement.Common

Namespace Designer.MigrationCodeGenerator
   Class ImlCategoryFilter
      Inherits ImlComponent


      Friend Sub New()
         MyBase.new()

         Me.BaseClassType = "CategoryFilterControl"
      End Sub

      Protected Overrides Sub RenderPrimaryTag()
         ' Without both a field list and a table name, nothing at all is rendered.
         If Not Me.cdfAttributes.IsPropertyExists("Fields", False) Then Exit Sub
         If Not Me.cdfAttributes.IsPropertyExists("InternalUse:Table", False) Then Exit Sub

         Dim fields As String, separator As String
         Dim arrFields As String()
         fields = Me.cdfAttributes.GetPropertyString("Fields", False, Nothing)
         arrFields = Split(fields, ",")
         If arrFields.Length = 0 Then Exit Sub

         ' Render "All" link
         separator = G10NRoutines.GetLocalizedString("Txt:All", New Hashtable)

         ' The localized "All" text becomes the Text of both the link button and the label, whose
         ' IDs end in "_All_LB" and "_All_L".
         RenderLinkButton(Me.controlId & "_All", separator)
         RenderLabel(Me.controlId & "_All", separator)

         ' Render component for each field
         Dim tableLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
         Dim tableDef As BaseClasses.Data.TableDefinition = _
               tableLoader.GetTableDefinition(Me.cdfAttributes.GetPropertyString("InternalUse:Table", False, Nothing))
         Dim xmlTableDef As SchemaManagement.XmlTableDefinition

         xmlTableDef = SchemaMgr.GetCurrentlyLinkedTableDefinition( _
            Me.cdfAttributes.GetPropertyString("InternalUse:Table", False, Nothing))

         ' Render Separator
         RenderSeparator(Me.controlId & "_All")

         Dim fieldName As String, columnObj As BaseClasses.Data.BaseColumn
         Dim xmlColumnDef As SchemaManagement.ColumnDefinition
         Dim unicCatControlId As String
         ' Example: with controlId "CF" and a column whose identifier is "Region", the controls
         ' get the IDs CF_Region_DDLL, CF_Region_DDL, CF_Region_LB, CF_Region_L, CF_RegionValue_L
         ' and CF_Region_Sep.
         For Each fieldName In arrFields
            ' Check whether the new field name is already encoded with C2, C5 letters
            columnObj = tableDef.ColumnList.GetByAnyName(fieldName)
            ' A listed field that matches no column in the table definition produces no controls
            ' and no separator.
            If Not columnObj Is Nothing Then
               unicCatControlId = Me.controlId & "_" & NamingPolicy.GetColumnIdentifier(columnObj)

               ' Looked up by the same field name in the linked schema; its DisplayName becomes
               ' the text of the drop-down label.
               xmlColumnDef = xmlTableDef.GetColumnByAnyName(fieldName)

               ' Render Drop Down list Label
               RenderDropDownListLabel(unicCatControlId, xmlColumnDef.DisplayName)
               ' Render DDL
               RenderDropDownList(unicCatControlId)
               ' Render Link Button
               RenderLinkButton(unicCatControlId, Nothing)
               ' Render Selected Value Label
               RenderLabel(unicCatControlId, Nothing)
               ' Render Label
               RenderLabel(unicCatControlId & "Value", Nothing)

               ' Render Separator
               RenderSeparator(unicCatControlId)
            End If
         Next fieldName
      End Sub

      Private Sub RenderSeparator(ByVal controlId As String)
         Dim separator As String
         ' A ValSep:Text property, when present, replaces the built-in separator text.
         If Not cdfAttributes.IsPropertyExists("ValSep:Text", True) Then
            separator = "&nbsp&gt;&nbsp;"
         Else
            separator = cdfAttributes.GetPropertyString("ValSep:Text", True, Nothing)
         End If

         Dim fullControlId As String = controlId & "_Sep"
         AddIdAndRunat(fullControlId)
         uiWriter.AddAttribute("Visible", Boolean.FalseString)
         uiWriter.AddAttribute("Text", separator)
         uiWriter.RenderBeginAndEndTags("asp:Literal", False)

      End Sub
      Private Sub RenderDropDownListLabel(ByVal controlId As String, _
                          ByVal defaultValue As String)

         Dim fullControlId As String = controlId & "_DDLL"
         AddIdAndRunat(fullControlId)

         uiWriter.AddAttribute("Visible", Boolean.FalseString)    ' To be always at initial load
         ' Text is written only when the value is non-blank after trimming, so Nothing or spaces
         ' leave the label without Text.
         If Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "" Then
            uiWriter.AddAttribute("Text", defaultValue, True)
         End If

         uiWriter.AddAttribute("CssClass", "subcategory_label")

         uiWriter.RenderBeginAndEndTags("asp:Label", False)
      End Sub

      Private Sub RenderDropDownList(ByVal controlId As String)

         Dim fullControlId As String = controlId & "_DDL"
         AddIdAndRunat(fullControlId)

         uiWriter.AddAttribute("Visible", Boolean.FalseString)    ' To be always at initial load
         uiWriter.AddAttribute("CssClass", "Filter_Input")
         ' AutoPostBack makes every change of selection post the page back.
         uiWriter.AddAttribute("AutoPostBack", Boolean.TrueString)

         uiWriter.RenderBeginAndEndTags("asp:DropDownList", False)
      End Sub
      Private Sub RenderLinkButton(ByVal controlId As String, ByVal defaultValue As String)

         Dim fullControlId As String = controlId & "_LB"
         AddIdAndRunat(fullControlId)

         uiWriter.AddAttribute("Visible", Boolean.FalseString)    ' To be always at initial load
         ' The same blank check applies here; the per-field link buttons are passed Nothing and so
         ' carry no Text.
         If Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "" Then
            uiWriter.AddAttribute("Text", defaultValue, True)
         End If

         uiWriter.RenderBeginAndEndTags("asp:LinkButton", False)
      End Sub
      Private Sub RenderLabel(ByVal controlId As String, ByVal defaultValue As String)

         Dim fullControlId As String = controlId & "_L"
         AddIdAndRunat(fullControlId)

         uiWriter.AddAttribute("Visible", Boolean.FalseString)    ' To be always at initial load
         ' Only the "All" label receives Text; the per-field labels are passed Nothing.
         If Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "" Then
            uiWriter.AddAttribute("Text", defaultValue, True)
         End If

         uiWriter.RenderBeginAndEndTags("asp:Label", False)
      End Sub

   End Class
End Namespace
