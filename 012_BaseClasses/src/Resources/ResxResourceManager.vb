' Serves resources from .resx files on disk instead of compiled .resources. Create picks the
' ResourceSet type. The base manager calls InternalGetResourceSet on lookups, which checks the
' per-culture cache in ResourceSets. On a miss it asks FindResourceFile for a path named by
' GetResourceFileName and loads it through CreateResourceSet. If no file is found, it walks up the
' culture's parents.
Imports System.Globalization
Imports System.Resources

Namespace Resources

<Serializable()> _
Public Class ResxResourceManager
	Inherits System.Resources.ResourceManager

	Private _ResourceDir As String
	Private _ResourceSetType As Type

	''' <summary>
	''' Private, so instances come only through Create.
	''' </summary>
	Private Sub New(ByVal baseName As String, ByVal resourceDir As String, ByVal usingResourceSet As Type)
		MyBase.New(usingResourceSet)

		Me._ResourceSetType = usingResourceSet

		If IsNothing(baseName) Then
			Throw New ArgumentNullException("baseName")
		End If

		If IsNothing(resourceDir) Then
			Throw New ArgumentNullException("resourceDir")
		End If

		' BaseNameField feeds MyBase.GetResourceFileName, so this name decides which file name is
		' searched for.
		BaseNameField = baseName
		Me._ResourceDir = resourceDir

	End Sub

	Public Shared Function Create(ByVal baseName As String, ByVal resourceDir As String, ByVal usingResourceSet As Type) As System.Resources.ResourceManager

		' When no type is given, ResXResourceSet becomes the default.
		If IsNothing(usingResourceSet) Then
			Try
				usingResourceSet = GetType(ResXResourceSet)
			Catch
			End Try
		End If

		Return New ResxResourceManager(baseName, resourceDir, usingResourceSet)

	End Function

	''' <summary>
	''' Tries the resource directory first, then the bare file name, which resolves against the
	''' process's current directory, and returns Nothing when neither exists.
	''' </summary>
	Private Function FindResourceFile(ByVal culture As CultureInfo) As String

		Dim sResourceFile As String = GetResourceFileName(culture)

		If IsNothing(Me._ResourceDir) = False Then
			Dim sResourceDirFile As String = System.IO.Path.Combine(Me._ResourceDir, sResourceFile)
			If System.IO.File.Exists(sResourceDirFile) Then
				Return sResourceDirFile
			End If
		End If

		If System.IO.File.Exists(sResourceFile) Then
			Return sResourceFile
		End If

		Return Nothing

	End Function

	Protected Overrides Function GetResourceFileName(ByVal culture As CultureInfo) As String

		Dim sResult As String = MyBase.GetResourceFileName(culture)

		' Example: base name "Strings" with culture fr gives "Strings.fr.resources", which becomes
		' "Strings.fr.resx".
		If Len(sResult) > Len(".resources") Then
			sResult = sResult.Substring(0, sResult.Length - ".resources".Length)
			sResult += ".resx"
		End If

		Return sResult

	End Function

	Protected Overrides Function InternalGetResourceSet(ByVal culture As CultureInfo, ByVal createIfNotExists As Boolean, ByVal tryParents As Boolean) As System.Resources.ResourceSet

		Dim sResourceFile As String
		'first, look for the requested resource file
		Dim rsResult As ResourceSet = CType(Me.ResourceSets(culture), ResourceSet)

		If IsNothing(rsResult) = False Then
			Return rsResult
		End If

		sResourceFile = FindResourceFile(culture)
		If IsNothing(sResourceFile) = False Then
			rsResult = CreateResourceSet(sResourceFile)
			If IsNothing(rsResult) = False Then
				Me.ResourceSets.Add(culture, rsResult)
			End If
			Return rsResult
		End If

		If tryParents Then
			' At the invariant culture no parent remains, so a missing file ends the lookup with
			' MissingManifestResourceException.
			If culture.Equals(CultureInfo.InvariantCulture) Then
				Throw New MissingManifestResourceException
			End If
			Dim cultureParent As CultureInfo = culture.Parent
			rsResult = Me.InternalGetResourceSet(cultureParent, createIfNotExists, tryParents)
			If IsNothing(rsResult) = False Then
				' The parent's set is cached under the requested culture too, so the next lookup
				' for it skips the file search.
				Me.ResourceSets.Add(culture, rsResult)
			End If
			Return rsResult
		End If

		Return rsResult

	End Function

	Private Function CreateResourceSet(ByVal file As String) As ResourceSet

		If IsNothing(Me._ResourceSetType) Then
			Return New ResXResourceSet(file)
		End If

		' The type must have a public constructor that takes one string path. Without it,
		' MissingMethodException is rethrown as InvalidOperationException.
		Dim paramList() As Object = New Object() {file}
		Try
			Return CType(Activator.CreateInstance(Me._ResourceSetType, paramList), System.Resources.ResourceSet)
		Catch ex As MissingMethodException
			Throw New InvalidOperationException("Bad ResourceSet Type", ex)
		End Try

	End Function

End Class
End Namespace
