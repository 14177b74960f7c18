' Turns a panel's component definition into ASP page markup by running its layout definition
' through the Page.xsl stylesheet. BuildASP parses the layout string, saves it as XML to a
' temporary file and passes that file to BuildFromXSL. BuildFromXSL makes sure the shared compiled
' transform is loaded and exposes an ASPCodeGenFunctions object to the stylesheet under the
' urn:ASPCodeGenFunctions namespace. The compiled stylesheet and its argument list are shared by
' all calls.
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports GalvaVik.CodeGenerator
Imports Iron.CommonSupport.HelperUtilities

Imports System.Web
Imports System.Web.UI
Imports System.CodeDom
Imports System.Resources
Imports Iron.IMLParser
Imports GalvaVik.Designer.Tools
Imports Iron.ComponentDefinition
Imports Iron.ASPXParser
Imports Iron.Localization
Imports Iron.Attributes
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Utilities

Namespace Designer.CodeGenerator

	''' <summary>
	''' This class is responsible for generating ASP code 
	''' </summary>
	Friend Class ASPGenerator

		Private Shared _ASP_XSLTransform As XslCompiledTransform
		Private Shared _XSLSettings As New XsltSettings(True, True)
		Private Shared _XSLResolver As New XmlUrlResolver()
		Private Shared _XslArgs As XsltArgumentList

		''' <summary>
		''' Page.xsl is loaded only while the shared transform is unset. Any load exception is
		''' swallowed here and the transform is unset again, so a later call loads it anew.
		''' </summary>
		Friend Shared Sub InitializeASPTemplates()
			Try
				If IsNothing(_ASP_XSLTransform) Then
					Dim overwriteCache As Boolean = False
					_ASP_XSLTransform = New XslCompiledTransform(overwriteCache)
					_ASP_XSLTransform.Load(SharedUtils.GetDesignerPath("\CodeGenerator\ASP Templates", "Page.xsl"), _XSLSettings, _XSLResolver)
				End If
			Catch ex As Exception
				_ASP_XSLTransform = Nothing
			End Try
		End Sub

		''' <summary>
		''' Returns Nothing when the definition or its layout is missing, and also when any step of
		''' the build throws, so callers cannot tell these cases apart from the result.
		''' </summary>
		Friend Shared Function BuildASP(ByVal instance_ImlComp As ImlComponent,
				 ByVal PanelDefinition As Cdf.ComponentDefinition, ByVal fileName As String) As String
			If (PanelDefinition Is Nothing) OrElse (PanelDefinition.GetLayoutDefinition() Is Nothing) Then
				Return Nothing
			End If

			Dim tempFile As String = Path.GetTempFileName()
			Try
				Dim strData As String
				Dim helperFnsASP As ASPCodeGenFunctions
				Dim layoutDef As LayoutDefinition = LayoutDefinition.GetLayoutFromString(
						PanelDefinition.GetLayoutDefinition())
				strData = ""

				'******************** Produce ASP output
				LayoutDefinition.SaveToXML(tempFile, layoutDef)
				helperFnsASP = New ASPCodeGenFunctions(instance_ImlComp, PanelDefinition)
				strData = BuildFromXSL(tempFile, helperFnsASP, fileName)
				Return strData
			Catch ex As Exception
				Return Nothing
			Finally
				Try
					' The temp file is removed whether or not the transform succeeded, and a
					' failed delete is ignored so it cannot replace the returned value.
					File.Delete(tempFile)
				Catch
				End Try
			End Try
		End Function


		Private Shared Function BuildFromXSL(ByVal layoutDefFilename As String,
				ByVal helperFns As ASPCodeGenFunctions, ByVal fileName As String) As String
			InitializeASPTemplates()
			Dim buf As New StringWriter()
			_XslArgs = New XsltArgumentList()
			_XslArgs.AddExtensionObject("urn:ASPCodeGenFunctions", helperFns)
			' If the template failed to load, the transform is still Nothing here, and the
			' resulting exception reaches BuildASP, which returns Nothing.
			_ASP_XSLTransform.Transform(layoutDefFilename, _XslArgs, buf)
			Return buf.ToString()
		End Function

	End Class
End Namespace
