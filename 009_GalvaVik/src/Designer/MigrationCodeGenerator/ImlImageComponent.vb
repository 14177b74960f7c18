' Renders two image-style components, a plain image and an image button, each of which sets its
' BaseClassType on construction and overrides RenderPrimaryTag. Each override builds a list of
' attribute names to exclude and passes it to the base RenderPrimaryTag, which handles every other
' attribute by its default routing. The image writes ImageUrl itself, while the button adds a
' default CommandName.
Imports System.Collections
Imports System.Web.UI

Namespace Designer.MigrationCodeGenerator

	Friend Class ImlImageComponent
		Inherits ImlComponent

		Friend Sub New()
			MyBase.New()

			BaseClassType = "Image"
		End Sub

#Region " Rendering functions "

		Protected Overrides Sub RenderPrimaryTag()
			' Stays empty when no ImageUrl attribute is present, so the ImageUrl attribute is
			' still written, with an empty value.
			Dim sImageUrl As String = ""
			Dim sWidth As String = ""

			If cdfAttributes.IsAttributePresent("ImageUrl") = True Then
				sImageUrl = cdfAttributes.GetAttribute("ImageUrl", Nothing)
			End If

			' define set of component specific parameters that should not be handled by the default routing.
			' Parameters.
			Dim arrExcludeAttributeNames() As String = Nothing
			Try
				Dim arrAttrList As New ArrayList
				arrAttrList.Add("Fields")
				arrAttrList.Add("CausesValidation")
				arrAttrList.Add("CommandName")
				arrAttrList.Add("Name")
				' If building the list throws, the array stays Nothing and the base call receives
				' Nothing.
				arrExcludeAttributeNames = CType(arrAttrList.ToArray(GetType(String)), String())
			Catch ex As Exception
			End Try

			uiWriter.AddAttribute("ImageUrl", sImageUrl, True)
			MyBase.RenderPrimaryTag(arrExcludeAttributeNames)
		End Sub

#End Region

	End Class

	Friend Class ImlImageButton
		Inherits ImlComponent

		Friend Sub New()
			MyBase.New()
			BaseClassType = "ImageButton"
		End Sub

		Protected Overrides Sub RenderPrimaryTag()
			' A CommandName of "Redirect" is supplied only when no CommandName property exists.
			If cdfAttributes.IsPropertyExists("CommandName", True) = False Then
				uiWriter.AddAttribute("CommandName", "Redirect", False)
			End If

			' define set of component specific parameters that should not be handled by the default routing.
			' Parameters.
			Dim arrExcludeAttributeNames() As String = Nothing
			Try
				Dim arrAttrList As New ArrayList
				arrAttrList.Add("Consumers")
				arrAttrList.Add("RedirectURL")
				arrAttrList.Add("ConfirmMessage")
				arrAttrList.Add("PostBack")
				arrAttrList.Add("ControlToUpdate")
				arrAttrList.Add("FieldValue")
				arrAttrList.Add("Name")
				arrAttrList.Add("RowDisplayAction")
				arrExcludeAttributeNames = CType(arrAttrList.ToArray(GetType(String)), String())
			Catch ex As Exception
			End Try

			MyBase.RenderPrimaryTag(arrExcludeAttributeNames)
		End Sub

	End Class

End Namespace
