' Turns designer components into ASP.NET server-control markup: a literal, a sort link button, a
' search text box, a hyperlink and plain text. Each constructor sets BaseClassType, and the render
' methods turn it into the tag name "asp:" plus that type. Each RenderPrimaryTag override writes
' the id and runat attributes, then the passthrough attributes minus an exclusion list, then the
' begin and end tags. The literal and the sort button share ParseFieldLabelText, which turns
' encoded field-label placeholders into display names using the calling component's table loader.
' The hyperlink overrides nothing and relies on the inherited rendering.
Imports System
Imports System.Collections
Imports GalvaVik.Designer
Imports GalvaVik.UI
Imports GalvaVik.Ui.Designer.Cdf
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports Microsoft.VisualBasic
Imports System.Web.UI


Namespace Designer.MigrationCodeGenerator
	''' <summary>
	''' This class is used to render literal control within the tag.
	''' </summary>
	''' <remarks></remarks>
	Friend Class ImlLiteral 
		Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent

		''' <summary>
		''' Initializes a new instance of the <see cref="ImlLiteral" /> class.
		''' </summary>
		Friend Sub New()
			BaseClassType = "Literal"
		End Sub

		''' <summary>
		''' Render the controls attributes inline.
		''' </summary>
		Protected Overrides Sub RenderPrimaryTag()
			' Stays Nothing when no Text property exists, so no Text attribute is written below.
			Dim PropText As String = Nothing

			If Me.cdfAttributes.IsPropertyExists("Text", True) Then
				PropText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False) 
				' The component's table name, when set, takes precedence over the table encoded in
				' the label text.
				PropText = ParseFieldLabelText(PropText, Me,Me.cdfAttributes.TableName)
			End If

			AddIdAndRunat(Me.controlId)

            ' Render the Text 
			If Not IsNothing(PropText) Then
				If PropText.IndexOf("{TableName}") <> -1 Then
				End If
				uiWriter.AddAttribute("Text", PropText, True)
			End If

			' Text is excluded here because it was already written above in resolved form.
			ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)

			uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)
			If Me.ComponentName.ToLower() = "copyrightmobile" Then
				uiWriter.WriteLine(GalvaVik.Tools.LicenseManager.GetEpilogue(Cdf.Constants.DeviceSizeEnum.Small))
			ElseIf Me.ComponentName.ToLower() = "copyright" Then
				uiWriter.WriteLine(GalvaVik.Tools.LicenseManager.GetEpilogue(Cdf.Constants.DeviceSizeEnum.Large))
			End If
		End Sub

		''' <summary>
		''' Labels that start with "%LANRODEX_DEFAULT%" become readable names; any other text is returned
		''' unchanged. For "%LANRODEX_DEFAULT%Orders%OrderDate" the table is "Orders" (the text up to the
		''' first "%") and the column is "OrderDate" (the text after the last "%").
		''' </summary>
		Friend Shared Function ParseFieldLabelText(ByVal fieldLabelText As String,ByVal requester As ImlComponent,Optional cbftablename As String = "") As String
			' A Nothing label makes StartsWith throw; the outer Catch swallows it and the function
			' returns its input unchanged, here Nothing.
			Try
				If fieldLabelText.StartsWith("%LANRODEX_DEFAULT%") Then
					Dim labelColumnName As String = fieldLabelText.Substring("%LANRODEX_DEFAULT%".Length())
					Dim tableName As String
					If String.IsNullOrEmpty(cbftablename)
						If labelColumnName.IndexOf("%")<0 Then
							tableName = labelColumnName
						Else
							' Only the text before the first "%" is the table, so "A%B%C" gives
							' table "A", while the column taken below is "C".
							tableName = labelColumnName.Substring(0,labelColumnName.IndexOf("%"))                         
						End If
					Else
						tableName = cbftablename
					End If
					Dim tablePrefix As String = TableNamingManager.GetTableNameFromTableUniqueName(tableName)
					' Without a column part, as in "%LANRODEX_DEFAULT%Orders", the result is the
					' UI form of the table name alone.
					If labelColumnName.IndexOf("%")<0 Then
						Return TryCast(CommonUtils.ConvertDBNameToUIName(tableName,True), String)
					Else
						Dim columnName As String = labelColumnName.Substring(labelColumnName.LastIndexOf("%") + 1)
						Try
							Dim tableLoader As TableDefinitionLoader = requester.GetTableLoader()
							Dim tabledef As TableDefinition = tableLoader.GetTableDefinition(tableName)
							Dim col As BaseColumn
							' Looks the column up by any of its names; an unknown column falls
							' back to converting the raw name.
							col = tabledef.ColumnList.GetByAnyName(columnName)
							Dim result As String = ""
							If col Is Nothing Then
								result = CommonUtils.ConvertDBNameToUIName(columnName, True)
							Else
								result = col.Name
								CommonUtils.TruncateLabel(result)
							End If
							Return result
						Catch ex As Exception
							Return columnName
						End Try
					End If
				End If
			Catch ex As Exception
			End Try

            Return fieldLabelText
        End Function

    End Class


	Friend Class ImlFieldSort
		Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent

		Friend Sub New()
			BaseClassType = "LinkButton"
		End Sub

		Protected Overrides Sub RenderPrimaryTag()
			' Unlike the literal, passthrough attributes are processed before Text is added; Text
			' is still excluded, so the resolved value is the only one written.
			AddIdAndRunat(Me.controlId)

			ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)

			'Set the Text.
			Dim PropText As String = Nothing
			If Me.cdfAttributes.IsPropertyExists("Text", True) Then
				PropText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False) 
				PropText = ImlLiteral.ParseFieldLabelText(PropText, Me,Me.cdfAttributes.TableName)
			End If

			If Not IsNothing(PropText) Then
				uiWriter.AddAttribute("Text", PropText, True)
			End If
			' Sort buttons default to not triggering page validation unless the designer set
			' CausesValidation explicitly.
			If not Me.cdfAttributes.IsPropertyExists("CausesValidation", True) Then
				uiWriter.AddAttribute("CausesValidation", "False", False)
			End If

			uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)
		End Sub
	End Class


	Friend Class ImlSearchFilter 
		Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent
        Friend Sub New()
			BaseClassType = "TextBox"
		End Sub


		Protected Overrides Sub RenderPrimaryTag()
			AddIdAndRunat(Me.controlId)

			' Stays Nothing if building the list fails, for example when Exclusions is Nothing,
			' and is then passed on as it is.
			Dim exlusionsString As String() = Nothing
			Try
				Dim exclusionsList As New ArrayList()
				For Each exlusion As String In Me.Exclusions
					exclusionsList.Add(exlusion)
				Next
				' CaseSensitive and Fields are filter settings rather than TextBox attributes, so
				' they are kept out of the rendered tag.
				exclusionsList.Add("CaseSensitive")
				exclusionsList.Add("Fields")
				exlusionsString = DirectCast(exclusionsList.ToArray(GetType(String)), String())
			Catch ex As Exception
			End Try
			ProcessPrimaryTagPassthroughAttributes(exlusionsString, Nothing) 
			uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)
		End Sub

	End Class

    Friend Class ImlHyperLink
        Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent

        Friend Sub New()
            BaseClassType = "HyperLink"
        End Sub


    End Class

 Friend Class ImlText
        Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent

        Friend Sub New()
            ' No control class: this component writes raw text instead of a tag.
            BaseClassType = Nothing
        End Sub

        Protected Overrides Sub RenderPrimaryTag()
            Dim PropText As String
            If Me.cdfAttributes.IsPropertyExists("Text", True) Then
                PropText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
                ' The resolved text goes straight into the page; nothing is written when the Text
                ' property is absent.
                Me.uiWriter.Write(PropText)
            End If
        End Sub
        ''' <summary>
        ''' Left empty so that no start or end comment surrounds the bare text.
        ''' </summary>
        Protected Overrides Sub RenderStartComment()
        End Sub

        Protected Overrides Sub RenderEndComment()
        End Sub
End Class
End Namespace
