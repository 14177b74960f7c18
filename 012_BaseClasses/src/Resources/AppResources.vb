Imports System.Web
Imports BaseClasses.Configuration

Namespace Resources
Public Class AppResources

	''' <summary>
	''' Nothing gives an empty string. A missing resource or any lookup error returns the key
	''' itself, so callers always get displayable text.
	''' </summary>
	Public Shared Function GetResourceValue(ByVal keyval As String, ByVal appName As String) As String
		If IsNothing(keyval) Then
			Return String.Empty
		End If

		Dim ReturnVal As String
		Try
			' An empty class name falls back to the configured ApplicationName.
			If appName = "" Then
				appName = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			End If
			Dim val As Object = HttpContext.GetGlobalResourceObject(appName, keyval)
			If (Not val Is Nothing) Then
				ReturnVal = val.ToString
			Else
				Return keyval
			End If
		Catch
			' This method will be called in design mode, when looking up a resource may cause an error.
			' Catch any error and return the keyname since that's essentially what the new .ascx tag pages do
			' where the resource tags cause an error since they are not defined.
			Return keyval
		End Try

		Return ReturnVal

	End Function

	''' <summary>
	''' Replaces each {Name} token with global resource Name. For example, "Hello {Greeting}" with
	''' Greeting = "Hi" gives "Hello Hi". Tokens without a resource are left as written.
	''' </summary>
	Public Shared Function ExpandResourceValue(ByVal keyval As String) As String
		If keyval Is Nothing Then
			Return ""
		End If

		Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)

		Dim reg As System.Text.RegularExpressions.Regex
		Dim mc As System.Text.RegularExpressions.MatchCollection

		Dim newVal As String = keyval
		' The match runs from "{" to the nearest "}", so tokens do not nest.
		reg = New System.Text.RegularExpressions.Regex("\{([^}]*)\}")

		mc = reg.Matches(keyval)
		Dim m As System.Text.RegularExpressions.Match
		Dim val As Object
		For Each m In mc
			Try
				' Trim strips every leading and trailing brace, but whitespace inside the braces
				' stays part of the key.
				val = HttpContext.GetGlobalResourceObject(appName, m.Value.ToString.Trim(New Char() {"{"c, "}"c}))
				If Not val Is Nothing AndAlso Not m.Value Is Nothing Then
					newVal = newVal.Replace(m.Value.ToString(), val.ToString())
				End If
			Catch exp As Exception
				' This method will be called in design mode, when looking up a resource may cause an error.
				' Catch any error and return the keyname since that's essentially what the new .ascx tag pages do
				' where the resource tags cause an error since they are not defined.
			End Try
		Next
		Return newVal

	End Function
End Class
End Namespace
