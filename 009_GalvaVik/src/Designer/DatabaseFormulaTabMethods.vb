' Reads a tab configuration from an XML file in the designer folder and finds the entry for a
' given field category and validation type. It also gets method code from the current page's
' parsed page class or control class for formula editing. For VB or C# base-class code, it
' rewrites the signature into an override. The deserialized configuration and the current formula
' tab control are held in shared fields, so every caller uses the same instances.
Imports System.IO
Imports GalvaVik.DesignerUI.DesignAndPreviewPage

Namespace Designer

	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Public Class DatabaseFormulaTabMethods

		Private Const customTabsFileName As String = "DatabaseFormulaTab.xml"
		''' <summary>
		''' This path is worked out once, when the type is first used.
		''' </summary>
		Private Shared customTabsFilePath As String = SharedUtils.GetDesignerPath("", customTabsFileName)

		' simimally colours those keywords and tokens that are valid and highlighted.
		Public Shared VBLang As New ActiproSoftware.SyntaxEditor.AdvanceVBSyntaxLanguage()

		Public Shared CSLang As New ActiproSoftware.SyntaxEditor.AdvanceCSharpSyntaxLanguage()

		' is used to simply colour all tokens/errors
		Public Shared ErrorLang As New ActiproSoftware.SyntaxEditor.Addons.Dynamic.DynamicSyntaxLanguage()


		Private Shared MyTabs As New Hashtable

		' tab list according to the field types
		Private _CodeTabList As New Hashtable
		Private _ConfigureTabList As New Hashtable

		''' <summary>
		''' This stays Nothing until a load succeeds, so a failed load is tried again on the next
		''' access.
		''' </summary>
		Private Shared _customTabs As DatabaseFormulaTab = Nothing

		Friend Shared ReadOnly Property CustomTabs() As DatabaseFormulaTab
			Get
				' Any error, such as a missing file or bad XML, is caught and gives Nothing; the
				' Finally block closes the reader in every case.
				If _customTabs IsNot Nothing Then Return _customTabs
				Dim sr As StreamReader = Nothing
				Try
					' Construct Serializer
					Dim myType As Type = GetType(DatabaseFormulaTab)
					Dim mySerializer As New System.Xml.Serialization.XmlSerializer(myType)
					sr = New StreamReader(customTabsFilePath)

					' call deserialize method and cast to the object type
					Dim tabs As DatabaseFormulaTab = CType(mySerializer.Deserialize(sr), DatabaseFormulaTab)
					_customTabs = tabs
				Catch e As Exception
				Finally
					If sr IsNot Nothing Then sr.Close()
				End Try
				Return _customTabs
			End Get
		End Property

		''' <summary>
		''' Looks up a per-instance cache keyed by the invariant uppercase of fieldType &amp; "_"
		''' &amp; validationType. For example, "text" and "email" give "TEXT_EMAIL". Only hits are
		''' cached, so a pair with no match is searched again on each call.
		''' </summary>
		Friend Function GetTabList(ByVal fieldType As String, ByVal validationType As String, ByVal insideItemTemplate As Boolean) As DatabaseFormulaTabType
			Dim xx As String = BaseClasses.Utils.StringUtils.InvariantUCase(fieldType & "_" & validationType)
			If _CodeTabList.Contains(xx) Then
				Return CType(_CodeTabList(xx), DatabaseFormulaTabType)
			Else
				Dim field As DatabaseNodeType
				field = GetField(fieldType, validationType)
				If field IsNot Nothing Then
					_CodeTabList.Add(xx, field.DatabaseFormulaTab)
					Return field.DatabaseFormulaTab
				End If
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Both fields are compared ignoring case, and the first matching node in file order is
		''' returned.
		''' </summary>
		Friend Shared Function GetField(ByVal nodeType As String, ByVal validationType As String) As DatabaseNodeType
			Dim tabs As DatabaseFormulaTab = CustomTabs
			If tabs Is Nothing Then Return Nothing
			For Each db As DatabaseNodeType In tabs.DatabaseNode
				If db.DatabaseNodeCategory.Equals(nodeType, StringComparison.InvariantCultureIgnoreCase) AndAlso db.ValidationType.Equals(validationType, StringComparison.InvariantCultureIgnoreCase) Then
					Return db
				End If
			Next
			Return Nothing
		End Function

		Public Shared _databaseFormulaTab As DesignerUI.FormulaTabInDatabasesTab
		''' <summary>
		''' "Section 1" gives the named method from the page or control class. "Section 2" gives the
		''' same method from the "Base"-prefixed control class. Any other string gives "". The
		''' section names are matched with case.
		''' </summary>
		Friend Shared Function GetCode(ByVal tagObject As Object, ByVal SectiontoRetrieve As String) As String
			If tagObject Is Nothing Then Return Nothing
			Dim strClass As GalvaVik.DesignerUI.DesignAndPreviewPage.GotoItem
			Try
				' If the cast fails, the exception is swallowed and strClass stays Nothing, which
				' the next check turns into a Nothing result.
				strClass = CType(tagObject, GalvaVik.DesignerUI.DesignAndPreviewPage.GotoItem)
			Catch e As Exception
			End Try

			If IsNothing(strClass) Then Return Nothing
			Dim isClass As Boolean = (strClass.customizationType = GalvaVik.DesignerUI.DesignAndPreviewPage.GotoItemType.PageClass)
			Dim parser As GalvaVik.DesignerUI.CodeParser
			If isClass Then
				parser = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedPageClass()
			Else
				parser = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedControlClass()
			End If
			If parser Is Nothing Then Return Nothing
			If SectiontoRetrieve.Equals("Section 1") Then
				Return parser.GetMethodCode(strClass.ClassName, strClass.MethodName, False)
			ElseIf SectiontoRetrieve.Equals("Section 2") Then
				If isClass Then Return ""
				' The base method is marked virtual or Overridable, so the keyword is swapped to
				' make a signature that can override it.
				Dim preCode As String = parser.GetMethodCode("Base" & strClass.ClassName, strClass.MethodName, False)
				Dim language As System.Management.CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()
				If language = Global.System.Management.CodeLanguage.CSharp Then
					preCode = preCode.Replace("virtual", "override")
				ElseIf language = Global.System.Management.CodeLanguage.VB Then
					preCode = preCode.Replace("Overridable", "Overrides")
					preCode = RemoveHandlesKeyword(preCode)
				End If
				Return preCode
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Removes the first Handles Me.x or MyBase.x clause when " handles " comes before the
		''' first line feed or the first carriage return. If the code has no line break, it is
		''' returned unchanged.
		''' </summary>
		Friend Shared Function RemoveHandlesKeyword(ByVal code As String) As String
			If code Is Nothing OrElse code.Trim = "" Then Return ""
			Dim nHandles As Integer = code.ToLowerInvariant.IndexOf(" handles ")
			If nHandles < 0 Then Return code
			Dim nLineFeed As Integer = code.ToLowerInvariant.IndexOf(vbLf)
			Dim nReturns As Integer = code.ToLowerInvariant.IndexOf(vbCr)
			If nHandles < nLineFeed OrElse nHandles < nReturns Then
				' The pattern lets "_" line continuations sit between Handles and the member. "Sub
				' Page_Load() Handles MyBase.Load" becomes "Sub Page_Load() " plus the rest of the
				' code.
				Dim regex As New System.Text.RegularExpressions.Regex("( handles)( )+(_([^a-zA-Z0-9'])*)*(me|mybase)\.[a-zA-Z]+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				Dim line As String = regex.Replace(code, " ", 1, 1)
				Return line
			End If
			Return code
		End Function

		''' <summary>
		''' Disposes the previous tab before making a new one, so only one instance is held in the
		''' shared field.
		''' </summary>
		Friend Shared Function GetFormulaTab(ByVal columnType As String) As GalvaVik.DesignerUI.FormulaTabInDatabasesTab
			If Not _databaseFormulaTab Is Nothing Then
				_databaseFormulaTab.Dispose()
			End If
			_databaseFormulaTab = New GalvaVik.DesignerUI.FormulaTabInDatabasesTab
			Return _databaseFormulaTab
		End Function

	End Class
End Namespace
