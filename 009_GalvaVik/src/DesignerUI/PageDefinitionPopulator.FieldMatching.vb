' Supplies column and field matching helpers for the partial page-definition populator.
' GetCandidatesList narrows a column set to unprocessed Binary columns and to Image columns that
' configuration accepts as file elements. GetBestMatch pairs the resulting candidate names with
' other columns by case-insensitive substring containment and picks one column for a given name.
' RemoveFileCompanionFields drops the companion fields named by file upload and download controls
' from the value and label control lists.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Reflection
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Data.TWComboUtils
Imports System.Text.RegularExpressions


Namespace DesignerUI
Partial Class PageDefinitionPopulator

	''' <summary>
	''' processedCandidates holds UniqueName strings. Columns of any type other than Image or Binary
	''' are never returned.
	''' </summary>
	Private Shared Function GetCandidatesList(ByVal columns() As ColumnDefinition, ByVal processedCandidates As ArrayList) As ArrayList
		Dim candidates As New ArrayList()
		For Each currColDef As ColumnDefinition In columns
			If Not processedCandidates.Contains(currColDef.UniqueName) Then
				Select Case currColDef.Type
					Case "Image"
						If ConfigurationOptions.Instance.IsValidFileColElement(currColDef.UniqueName, "File") Then
							candidates.Add(currColDef)
						End If
					Case "Binary"
						candidates.Add(currColDef)
				End Select
			End If
		Next
		Return candidates
	End Function

	''' <summary>
	''' Returns Nothing on an empty resultants or candidates list, or an empty toMatch.
	''' </summary>
	Private Shared Function GetBestMatch(ByVal candidates As ArrayList, ByVal resultants As ArrayList, ByVal toMatch As String) As ColumnDefinition
		If resultants Is Nothing OrElse resultants.Count = 0 Then
			Return Nothing
		End If
		If String.IsNullOrEmpty(toMatch) Then
			Return Nothing
		End If
		If candidates Is Nothing OrElse candidates.Count = 0 Then
			Return Nothing
		End If

		Dim bestMatchCandidates As New ArrayList()
		Dim candidatesUsed As New Hashtable()
		For Each resultantColDef As ColumnDefinition In resultants
			For Each candColDef As ColumnDefinition In candidates
				' A candidate qualifies when its name appears anywhere inside the resultant's
				' name, ignoring case, and no resultant currently holds that name.
				If Not String.IsNullOrEmpty(candColDef.UniqueName) AndAlso Not bestMatchCandidates.Contains(candColDef.UniqueName) AndAlso resultantColDef.UniqueName.ToLowerInvariant().Contains(candColDef.UniqueName.ToLowerInvariant()) Then
					If candidatesUsed.ContainsKey(resultantColDef) Then
						' A longer contained name replaces the stored one. For resultant
						' "Preview_Image", candidate "Preview" (7 chars) is stored first and then
						' "Preview_Image" (13 chars) replaces it. If the longer name comes first,
						' the shorter one is never stored. The released shorter name can then be
						' claimed by a later resultant.
						If (CStr(candidatesUsed(resultantColDef))).Length < candColDef.UniqueName.Length Then
							' We have a closer match which is some how better.
							' i.e. The column may be Preview_Image which can be matched to Preview and Preview_Image. The latter is better since 
							' all the chars match
							If bestMatchCandidates.Contains(candidatesUsed(resultantColDef)) Then
								bestMatchCandidates.Remove(candidatesUsed(resultantColDef))
							End If
							candidatesUsed(resultantColDef) = candColDef.UniqueName
							bestMatchCandidates.Add(candColDef.UniqueName)
						End If
					Else
						candidatesUsed.Add(resultantColDef, candColDef.UniqueName)
						bestMatchCandidates.Add(candColDef.UniqueName)
					End If
				End If
			Next
		Next
		' If toMatch is a claimed name, the resultant holding it is returned. Otherwise the first
		' resultant that got no candidate is returned. For resultants "A_File" and "B", candidate
		' "A" and toMatch "X", the function returns "B".
		If bestMatchCandidates.Contains(toMatch) Then
			For Each currentColDef As ColumnDefinition In candidatesUsed.Keys
				If CStr(candidatesUsed(currentColDef)) = toMatch Then
					Return currentColDef
				End If
			Next
		Else
			If candidatesUsed.Count < resultants.Count Then
				For Each resultantColDef As ColumnDefinition In resultants
					If Not candidatesUsed.ContainsKey(resultantColDef) Then
						Return resultantColDef
					End If
				Next
			End If
		End If
		' Also reached when every resultant holds a candidate and toMatch is not among them.
		Return Nothing
	End Function

	''' <summary>
	''' Both lists are replaced through ByRef. Only the companion fields themselves are removed, and
	''' the upload or download field stays. Names are matched with ArrayList.Contains, which
	''' compares strings exactly.
	''' </summary>
	Friend Shared Sub RemoveFileCompanionFields(ByRef fieldValList As ArrayList, ByRef fieldLblList As ArrayList)
		Dim newlistValControls As New ArrayList()
		Dim newlistLblControls As New ArrayList

		Try
			' 1. Get a list of all the fields which are designated as file_companions.
			Dim listOfFileCompanionFields As New ArrayList()
			For Each currFieldValueControl As FieldValueControl In fieldValList
				If currFieldValueControl.FieldValueStyle.Equals("FileUpload", StringComparison.InvariantCultureIgnoreCase) OrElse currFieldValueControl.FieldValueStyle.Equals("FileDownload", StringComparison.InvariantCultureIgnoreCase) Then
					' Companion names that are blank or only whitespace are ignored.
					If currFieldValueControl.FileCompanionFldName IsNot Nothing AndAlso currFieldValueControl.FileCompanionFldName.Trim <> "" Then
						listOfFileCompanionFields.Add(currFieldValueControl.FileCompanionFldName)
					End If
				End If
			Next

			' 2. Iterate thru fields and remove all file companion fields.
			For Each currFieldValueControl As FieldValueControl In fieldValList
				If listOfFileCompanionFields.Contains(currFieldValueControl.FieldName) Then
					' Do nothing here.
				Else
					newlistValControls.Add(currFieldValueControl)
				End If
			Next

			For Each currFieldLabelControl As FieldLabelControl In fieldLblList
				If listOfFileCompanionFields.Contains(currFieldLabelControl.FieldName) Then
					' Do nothing here.
				Else
					newlistLblControls.Add(currFieldLabelControl)
				End If
			Next

		Catch skippedException As Exception
			' After any error both lists are left as they were passed in, so a partial filter is
			' never returned.
			newlistValControls = fieldValList
			newlistLblControls = fieldLblList
		End Try

		fieldValList = newlistValControls
		fieldLblList = newlistLblControls
	End Sub

	<Obfuscation(Exclude:=True, ApplyToMembers:=True)>
	Friend Enum FieldDirection
		Down
		Across
	End Enum

	<Obfuscation(Exclude:=True, ApplyToMembers:=True)>
	Friend Enum FieldOrder
		BestFit
		DatabaseFieldOrder
	End Enum

End Class
End Namespace
