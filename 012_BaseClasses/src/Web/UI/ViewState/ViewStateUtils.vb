Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.Caching
Imports System.Web.SessionState


Namespace Web.UI.ViewState

''' <summary>
''' defines a class with utility functions for saving and loading view state
''' </summary>

Public NotInheritable Class ViewStateUtils

	''' <summary>
	''' prevent this class from being instantiated
	''' </summary>
	Private Sub New()
	End Sub


	''' <summary>
	''' deserializes view state from the specified file
	''' </summary>
	Public Shared Function LoadViewStateFromFile(ByVal filepath As String) As Object
		Dim fs As StreamReader = Nothing

		Try
			fs = New StreamReader(filepath)
			Dim formatter As New LosFormatter
			Return formatter.Deserialize(fs)
		Finally
			If (Not IsNothing(fs)) Then
				fs.Close()
			End If
		End Try
	End Function


	''' <summary>
	''' serializes the view state object to the specified file
	''' </summary>
	Public Shared Sub SaveViewStateToFile(ByVal viewState As Object, ByVal filepath As String)

		Dim fs As StreamWriter = Nothing

		Try
			' An existing file at this path is overwritten.
			fs = New StreamWriter(filepath)
			Dim formatter As New LosFormatter
			formatter.Serialize(fs, viewState)
		Finally
			If (Not IsNothing(fs)) Then
				fs.Close()
			End If

		End Try
	End Sub


	''' <summary>
	''' serializes view state to a random temp file
	''' </summary>
	''' <returns>the full path of the temp file</returns>
	Public Shared Function SaveViewStateToTempFile(ByVal viewState As Object) As String
		' GetTempFileName creates an empty file with a unique name, which is then overwritten. The
		' file is not deleted here, so the caller owns its removal. GetTempFileName throws an
		' IOException once the temp folder holds 65535 such files.
		Dim tempFilePath As String = Path.GetTempFileName
		SaveViewStateToFile(viewState, tempFilePath)
		Return tempFilePath
	End Function


	''' <summary>
	''' deserializes view state from the specified string
	''' </summary>
	Public Shared Function DeserializeViewStateFromString(ByVal stateString As String) As Object
		Dim formatter As New LosFormatter
		Return formatter.Deserialize(stateString)
	End Function


	''' <summary>
	''' serializes the view state object to a string
	''' </summary>
	Public Shared Function SerializeViewStateToString(ByVal viewState As Object) As String
		Dim fs As StringWriter = Nothing

		Try
			fs = New StringWriter
			Dim formatter As New LosFormatter
			formatter.Serialize(fs, viewState)
			' The text is read before the writer is closed in Finally.
			Return fs.ToString
		Finally
			If (Not IsNothing(fs)) Then
				fs.Close()
			End If
		End Try
	End Function


	''' <summary>
	''' caches view state in asp.net cache
	''' </summary>
	''' <param name="viewState"></param>
	''' <param name="p"></param>
	''' <returns>key to retrieve the state</returns>
	Public Shared Function SaveViewStateToCache(ByVal viewState As Object, ByVal p As Page) As String
		Dim key As String = GetRandomKey(p.Session, p)
		SaveViewStateToCache(viewState, p, key)
		Return key
	End Function

	''' <summary>
	''' loads view state from asp.net cache
	''' </summary>
	''' <param name="p"></param>
	''' <param name="key"></param>
	Public Shared Function LoadViewStateFromCache(ByVal p As Page, ByVal key As String) As Object
		' The cache holds the LosFormatter string written by SaveViewStateToCache, not the object,
		' so it must be deserialized here. A missing or expired key returns Nothing.
		Dim viewState As Object = LoadViewStateFromCache(key, p.Cache)
		If (Not IsNothing(viewState)) Then
			viewState = DeserializeViewStateFromString(CType(viewState, String))
		End If
		Return viewState
	End Function


	''' <summary>
	''' caches view state in asp.net cache
	''' </summary>
	''' <param name="viewState"></param>
	''' <param name="p"></param>
	''' <param name="key"></param>
	''' <remarks></remarks>
	Public Shared Sub SaveViewStateToCache(ByVal viewState As Object, ByVal p As Page, ByVal key As String)
		Dim viewStateString As String = SerializeViewStateToString(viewState)

		If Not IsNothing(viewStateString) Then
			Dim timeoutSpan As TimeSpan

			If (p.Session.Timeout > 0) Then
				' The cached copy slides one minute longer than the session, so the state is still
				' there on the last request a session allows. For example, a 20-minute session
				' timeout gives a 21-minute sliding expiry. A timeout of zero or less uses a fixed
				' 24 hours instead.
				timeoutSpan = New TimeSpan(0, p.Session.Timeout + 1, 0)
			Else
				timeoutSpan = New TimeSpan(24, 0, 0)
			End If

			SaveViewStateToCache(viewStateString, key, p.Cache, timeoutSpan)
		End If
	End Sub


	''' <summary>
	''' loads view state from asp.net cache
	''' </summary>
	''' <param name="key"></param>
	''' <param name="c"></param>
	''' <remarks></remarks>
	Public Shared Function LoadViewStateFromCache(ByVal key As String, ByVal c As Cache) As Object
		' A Nothing key is rejected because Cache.Get would throw on it.
		If IsNothing(key) Then
			Throw New ArgumentNullException("key")
		End If

		Return c.Get(key)
	End Function

	''' <summary>
	''' caches view state in asp.net cache
	''' </summary>
	''' <param name="viewState"></param>
	''' <param name="key"></param>
	''' <param name="c"></param>
	''' <remarks></remarks>
	Public Shared Sub SaveViewStateToCache(ByVal viewState As Object, ByVal key As String, ByVal c As Cache, ByVal timeout As TimeSpan)
		If IsNothing(key) Then
			Throw New ArgumentNullException("key")
		End If

		Dim objToCache As Object = viewState

		If (Not IsNothing(objToCache)) Then
			' No absolute expiry is set, so only the sliding timeout and memory pressure remove
			' the entry. High priority makes it among the last to be evicted. Insert replaces any
			' entry already under the same key. A Nothing value is never inserted.
			c.Insert(key, objToCache, Nothing, DateTime.MaxValue, timeout, CacheItemPriority.High, Nothing)
		End If
	End Sub


	''' <summary>
	''' saves view state to session
	''' </summary>
	''' <returns>the key associated with the view state</returns>
	Public Shared Function SaveViewStateToSession(ByVal viewState As Object, ByVal p As Page) As String
		If TypeOf p Is BasePage Then
			Dim bp As BasePage = CType(p, BasePage)
			' An expired session on a BasePage yields Nothing instead of a key, so callers must
			' check for Nothing before writing the key into the page.
			If (Not bp.IsSessionValid) Then
				' Session has expired.
				Return Nothing
			End If
		End If

		Dim key As String = GetRandomKey(p.Session, p)
		SaveViewStateToSession(viewState, p, key)
		Return key
	End Function

	''' <summary>
	''' loads view state from session
	''' </summary>
	''' <param name="p"></param>
	''' <param name="key"></param>
	Public Shared Function LoadViewStateFromSession(ByVal p As Page, ByVal key As String) As Object
		Return LoadViewStateFromSession(key, p.Session)
	End Function


	''' <summary>
	''' saves view state to session
	''' </summary>
	''' <param name="viewState"></param>
	''' <param name="p"></param>
	''' <param name="key"></param>
	''' <remarks></remarks>
	Public Shared Sub SaveViewStateToSession(ByVal viewState As Object, ByVal p As Page, ByVal key As String)
		SaveViewStateToSession(viewState, key, p.Session)
	End Sub

	''' <summary>
	''' loads view state from session
	''' </summary>
	''' <param name="key"></param>
	''' <param name="s"></param>
	Public Shared Function LoadViewStateFromSession(ByVal key As String, ByVal s As HttpSessionState) As Object
		If IsNothing(key) Then
			Throw New ArgumentNullException("key")
		End If

		Dim viewState As Object = s.Item(key)

		' Out-of-process session modes serialize their items, so this method and
		' SaveViewStateToSession keep the state as a LosFormatter string there. In InProc mode the
		' object is stored and returned as is. Any String found in out-of-process mode is taken to
		' be already serialized.
		If (s.Mode <> SessionStateMode.InProc) Then
			If TypeOf viewState Is String Then
				viewState = DeserializeViewStateFromString(CType(viewState, String))
			End If
		End If

		Return viewState
	End Function

	''' <summary>
	''' saves view state to session
	''' </summary>
	''' <param name="viewState"></param>
	''' <param name="key"></param>
	''' <param name="s"></param>
	''' <remarks></remarks>
	Public Shared Sub SaveViewStateToSession(ByVal viewState As Object, ByVal key As String, ByVal s As HttpSessionState)
		If IsNothing(key) Then
			Throw New ArgumentNullException("key")
		End If

		If (s.Mode <> SessionStateMode.InProc) Then
			' A String is stored unchanged and treated as already serialized, so only other
			' objects are converted.
			If (TypeOf viewState Is String) = False Then
				viewState = SerializeViewStateToString(viewState)
			End If
		End If

		s(key) = viewState
	End Sub


	''' <summary>
	''' gets the default key to use for page state stored in session
	''' </summary>
	''' <param name="s"></param>
	''' <returns></returns>
	Public Shared Function GetDefaultKey(ByVal s As HttpSessionState) As String
		Return "CachedPageState" & ":" & s.SessionID
	End Function

	''' <summary>
	''' gets the default key to use for page state stored in session
	''' </summary>
	''' <param name="s"></param>
	''' <param name="url"></param>
	''' <returns></returns>
	Public Shared Function GetDefaultKey(ByVal s As HttpSessionState, ByVal url As System.Uri) As String
		Dim pathAndQuery As String = BaseClasses.Utils.NetUtils.RemoveUrlParam(url.PathAndQuery, REUSE_VIEWSTATE_URL_PARAM, -1, True, False, False)
		' The key has the form "CachedPageState:<SessionID>:<path and query>". The rpv parameter
		' is removed from the path and query, so a URL with or without it maps to the same key.
		' Every "&" becomes "%26", so the key holds no literal ampersand. For example,
		' /Edit.aspx?id=5&x=1 becomes /Edit.aspx?id=5%26x=1.
		Return GetDefaultKey(s) & ":" & pathAndQuery.Replace("&", "%26")
	End Function

	Public Shared Function GetDefaultKey(ByVal s As HttpSessionState, ByVal p As Page, ByVal g As Guid) As String
		' The key is built from the page's own session and request URL. The same GUID therefore
		' gives different keys on different pages or sessions.
		Return GetDefaultKey(p.Session, p.Request.Url) & ":" & g.ToString
	End Function

	Public Shared Function GetRandomKey(ByVal s As HttpSessionState, ByVal p As Page) As String
		' A fresh GUID per save means repeated saves for the same page and session never overwrite
		' one another.
		Dim myGuid As Guid = Guid.NewGuid()
		Return GetDefaultKey(p.Session, p, myGuid)
	End Function


	''' <summary>
	''' This URL parameter name is dropped when building keys, so its value never affects which
	''' stored state a URL maps to.
	''' </summary>
	Public Const REUSE_VIEWSTATE_URL_PARAM As String = "rpv"
	Public Const REUSE_VIEWSTATE_YES As String = "y"
	Public Const REUSE_VIEWSTATE_PARTIAL As String = "p"

	''' <summary>
	''' This is the hidden field name ASP.NET itself uses for page view state.
	''' </summary>
	Private Const VIEWSTATE_FIELD_NAME As String = "__VIEWSTATE"
	Private Const VIEWSTATEKEY_FIELD_NAME As String = "__VIEWSTATEKEY"

	''' <summary>
	''' These names are the keys inside StateBags that are serialized into the page. They are kept
	''' to two or three characters to shrink the encoded view state. A name must not be reused for a
	''' different setting within the same bag.
	''' </summary>
	Public Const VIEWSTATE_AllowFiltering As String = "AF"
	Public Const VIEWSTATE_AllowPaging As String = "AP"
	Public Const VIEWSTATE_AllowSorting As String = "AS"
	Public Const VIEWSTATE_AutoGenerateItems As String = "AG"
	Public Const VIEWSTATE_AutoLoadData As String = "AL"
	Public Const VIEWSTATE_CaseSensitive As String = "CS"
	Public Const VIEWSTATE_CheckedValue As String = "CV"
	Public Const VIEWSTATE_Consumers As String = "Co"
	Public Const VIEWSTATE_CssClass As String = "Css"
	Public Const VIEWSTATE_CurrentPageIndex As String = "CP"
	Public Const VIEWSTATE_DataFormat As String = "DF"
	Public Const VIEWSTATE_DataReaderAlwaysSortBy As String = "DS"
	Public Const VIEWSTATE_DataReaderFilter As String = "DF"
	Public Const VIEWSTATE_DataReaderSortBy As String = "DSB"
	Public Const VIEWSTATE_DfkaPreloadingEnabled As String = "DE"
	Public Const VIEWSTATE_DfkaPreloadingMaxBatchSize As String = "DB"
	Public Const VIEWSTATE_DisplayControl As String = "DC"
	Public Const VIEWSTATE_EnableLoadData As String = "ELD"
	Public Const VIEWSTATE_EnableSaveData As String = "ESD"
	Public Const VIEWSTATE_Field As String = "Fi"
	Public Const VIEWSTATE_Fields As String = "Fs"
	Public Const VIEWSTATE_FilterKey As String = "FK"
	Public Const VIEWSTATE_FirstPathValueText As String = "FP"
	Public Const VIEWSTATE_FirstSubcategoryValueText As String = "FS"
	Public Const VIEWSTATE_Function As String = "Fu"
	Public Const VIEWSTATE_GroupName As String = "GN"
	Public Const VIEWSTATE_GroupNamingContainerUID As String = "GC"
	Public Const VIEWSTATE_HtmlEncodeValue As String = "HV"
	Public Const VIEWSTATE_HtmlEncodeWhiteSpace = "HW"
	Public Const VIEWSTATE_ImageUrlFormat As String = "IU"
	Public Const VIEWSTATE_InitialValue As String = "IV"
	Public Const VIEWSTATE_IsAutoFocus As String = "IF"
	Public Const VIEWSTATE_IsDataCurrent As String = "IC"
	Public Const VIEWSTATE_IsRecordDataValid As String = "IR"
	Public Const VIEWSTATE_LoadData As String = "LD"
	Public Const VIEWSTATE_MaxDisplayedValues As String = "MD"
	Public Const VIEWSTATE_MaxGeneratedItems As String = "MG"
	Public Const VIEWSTATE_MaxSubcategoryValues As String = "MS"
	Public Const VIEWSTATE_Mode As String = "Mo"
	Public Const VIEWSTATE_NextPrevYearIncrement = "NP"
	Public Const VIEWSTATE_NextYearText As String = "NY"
	Public Const VIEWSTATE_NoSelectionText As String = "NS"
	Public Const VIEWSTATE_NullValueText As String = "NV"
	Public Const VIEWSTATE_OnlyDisplayMatchableValues As String = "OM"
	Public Const VIEWSTATE_OnlySaveIfChanged As String = "OS"
	Public Const VIEWSTATE_Operator As String = "Op"
	Public Const VIEWSTATE_PageSize As String = "PS"
	Public Const VIEWSTATE_ParentControlName As String = "PC"
	Public Const VIEWSTATE_ParentIdField As String = "PI"
	Public Const VIEWSTATE_ParentIdFieldOfContainer As String = "PIC"
	Public Const VIEWSTATE_PathContainerName As String = "PCN"
	Public Const VIEWSTATE_PathValueSeparatorTemplate As String = "PV"
	Public Const VIEWSTATE_PrevYearText As String = "PY"
	Public Const VIEWSTATE_QueryParameters As String = "QP"
	Public Const VIEWSTATE_RecordId As String = "Re"
	Public Const VIEWSTATE_RecordIndex As String = "RI"
	Public Const VIEWSTATE_RecordViewstateLoadingMaxBatchSize As String = "RV"
	Public Const VIEWSTATE_RedirectArgument As String = "RA"
	Public Const VIEWSTATE_RedirectUrl As String = "RU"
	Public Const VIEWSTATE_RenderContentsOnly As String = "RC"
	Public Const VIEWSTATE_RenderPasswordText As String = "RP"
	Public Const VIEWSTATE_RequiredRoles As String = "RR"
	Public Const VIEWSTATE_ResetInitialValueOnLoad As String = "RIV"
	Public Const VIEWSTATE_SaveData As String = "SD"
	Public Const VIEWSTATE_SavedCategoryPathValues As String = "SC"
	Public Const VIEWSTATE_SavedSubcategoryValueCount As String = "SS"
	Public Const VIEWSTATE_ShowNextPrevYear As String = "SN"
	Public Const VIEWSTATE_StandAlone As String = "SA"
	Public Const VIEWSTATE_SubcategoryContainerLabelName As String = "SL"
	Public Const VIEWSTATE_SubcategoryContainerName As String = "SCC"
	Public Const VIEWSTATE_SuppressErrors As String = "Su"
	Public Const VIEWSTATE_TableName As String = "Ta"
	Public Const VIEWSTATE_TextFormat As String = "TF"
	Public Const VIEWSTATE_TimeString As String = "TS"
	Public Const VIEWSTATE_TotalRecordCount As String = "TR"
	Public Const VIEWSTATE_TreatOtherValuesAsChecked As String = "TO"
	Public Const VIEWSTATE_UncheckedValue As String = "UV"
	Public Const VIEWSTATE_UrlParam As String = "Ur"
	Public Const VIEWSTATE_VirtualId As String = "VI"
	Public Const VIEWSTATE_WindowArguments As String = "WA"
	Public Const VIEWSTATE_WindowFeatures As String = "WF"
	Public Const VIEWSTATE_WindowName As String = "WN"

	Public Const VIEWSTATE__ColumnTableName As String = "_CT"
	Public Const VIEWSTATE__ColumnUniqueName As String = "_CU"
	Public Const VIEWSTATE__DataBoundRecordCheckSum As String = "_DB"
	Public Const VIEWSTATE__DataBoundRecordId As String = "_DR"
	Public Const VIEWSTATE__DataBoundRecordTable As String = "_DT"
	Public Const VIEWSTATE__FileKey As String = "_FK"
	Public Const VIEWSTATE__HiliteSettings As String = "_HS"
	Public Const VIEWSTATE__HilitedMenuItemIdSuffix As String = "_HMI"
	Public Const VIEWSTATE__IsDisplayFileInfo As String = "_IF"
	Public Const VIEWSTATE__isDestroyed As String = "_ID"

	' the below constants are defined in DataListLayout, but since they can be included in a base64
	' encoded string, it's best to make them shorter.

	Public Const VIEWSTATE__alternatingItemFrequency As String = "_aif"
	Public Const VIEWSTATE__alternatingItemOffset As String = "_aio"
	Public Const VIEWSTATE__alwaysShowHeaderAndFooter As String = "_ash"
	Public Const VIEWSTATE__separatorFrequency As String = "_sf"
	Public Const VIEWSTATE__separatorOffset As String = "_so"

#Region "Form fields"

	''' <summary>
	''' gets the value of the __VIEWSTATE form field.
	''' </summary>
	Public Shared Function GetViewStateFormFieldValue(ByVal r As HttpRequest) As String
		' Returns Nothing when the request was not a form post or the field is absent.
		Return r.Form.Item(VIEWSTATE_FIELD_NAME)
	End Function

	''' <summary>
	''' gets the value of the __VIEWSTATE form field.
	''' </summary>
	Public Shared Function GetViewStateFormFieldValue(ByVal p As Page) As String
		Return GetViewStateFormFieldValue(p.Request)
	End Function

	''' <summary>
	''' sets the value of the __VIEWSTATE form field.
	''' </summary>
	Public Shared Sub SetViewStateFormFieldValue(ByVal p As Page, ByVal value As String)
		p.ClientScript.RegisterHiddenField(VIEWSTATE_FIELD_NAME, value)
	End Sub

	''' <summary>
	''' gets the value of the __VIEWSTATEKEY form field.
	''' </summary>
	Public Shared Function GetViewStateKeyFormFieldValue(ByVal r As HttpRequest) As String
		Return r.Form.Item(VIEWSTATEKEY_FIELD_NAME)
	End Function

	''' <summary>
	''' gets the value of the __VIEWSTATEKEY form field.
	''' </summary>
	Public Shared Function GetViewStateKeyFormFieldValue(ByVal p As Page) As String
		Return GetViewStateKeyFormFieldValue(p.Request)
	End Function

	''' <summary>
	''' sets the value of the __VIEWSTATEKEY form field.
	''' </summary>
	Public Shared Sub SetViewStateKeyFormFieldValue(ByVal p As Page, ByVal value As String)
		p.ClientScript.RegisterHiddenField(VIEWSTATEKEY_FIELD_NAME, value)
	End Sub


#End Region

#Region "Saving data"

	''' <summary>
	''' Adds a value to the bag with the specified itemName.  If value is the same as
	''' defaultValue, then the item is not stored in the bag. (This saves memory array space.)
	''' </summary>
	''' <param name="bag"></param>
	''' <param name="itemName"></param>
	''' <param name="value"></param>
	''' <param name="defaultValue">the default value; if value is the same as this,
	''' then the item is not stored in the bag.</param>
	Public Shared Sub SaveItem(ByVal bag As StateBag, ByVal itemName As String, ByVal value As String, ByVal defaultValue As String)
		' Removing the item instead of storing Nothing means a later GetString returns the
		' caller's default. Save and read must therefore use the same default.
		If (IsNothing(value)) Then
			bag.Remove(itemName)
		Else
			' With a Nothing default, every non-Nothing value is stored.
			If (IsNothing(defaultValue) = False) Then
				If (value = defaultValue) Then
					bag.Remove(itemName)
					Exit Sub
				End If
			End If
			bag(itemName) = value
		End If
	End Sub

	''' <summary>
	''' Adds a value to the bag with the specified itemName.  If value is the same as
	''' defaultValue, then the item is not stored in the bag. (This saves memory array space.)
	''' </summary>
	''' <param name="bag"></param>
	''' <param name="itemName"></param>
	''' <param name="value"></param>
	''' <param name="defaultValue">the default value; if value is the same as this,
	''' then the item is not stored in the bag.</param>
	Public Shared Sub SaveItem(ByVal bag As StateBag, ByVal itemName As String, ByVal value As Boolean, ByVal defaultValue As Boolean)
		' An item equal to its default is left out of the bag, so reads must pass the same default
		' to get it back.
		If (value = defaultValue) Then
			bag.Remove(itemName)
		Else
			bag(itemName) = value
		End If
	End Sub

	''' <summary>
	''' Adds a value to the bag with the specified itemName.  If value is the same as
	''' defaultValue, then the item is not stored in the bag. (This saves memory array space.)
	''' </summary>
	''' <param name="bag"></param>
	''' <param name="itemName"></param>
	''' <param name="value"></param>
	''' <param name="defaultValue">the default value; if value is the same as this,
	''' then the item is not stored in the bag.</param>
	Public Shared Sub SaveItem(ByVal bag As StateBag, ByVal itemName As String, ByVal value As Int32, ByVal defaultValue As Int32)
		If (value = defaultValue) Then
			bag.Remove(itemName)
		Else
			bag(itemName) = value
		End If
	End Sub

	''' <summary>
	''' Adds a value to the bag with the specified itemName.  If value is the same as
	''' defaultValue, then the item is not stored in the bag. (This saves memory array space.)
	''' </summary>
	''' <param name="bag"></param>
	''' <param name="itemName"></param>
	''' <param name="value"></param>
	''' <param name="defaultValue">the default value; if value is the same as this,
	''' then the item is not stored in the bag.</param>
	Public Shared Sub SaveItem(ByVal bag As StateBag, ByVal itemName As String, ByVal value As Int16, ByVal defaultValue As Int16)
		If (value = defaultValue) Then
			bag.Remove(itemName)
		Else
			bag(itemName) = value
		End If
	End Sub

	''' <summary>
	''' Adds a value to the bag with the specified itemName.  If value is the same as
	''' defaultValue, then the item is not stored in the bag. (This saves memory array space.)
	''' </summary>
	''' <param name="bag"></param>
	''' <param name="itemName"></param>
	''' <param name="value"></param>
	''' <param name="defaultValue">the default value; if value is the same as this,
	''' then the item is not stored in the bag.</param>
	Public Shared Sub SaveItem(ByVal bag As StateBag, ByVal itemName As String, ByVal value As BaseClasses.Data.BaseTable, ByVal defaultValue As BaseClasses.Data.BaseTable)
		If (IsNothing(value)) Then
			bag.Remove(itemName)
		Else
			If (IsNothing(defaultValue) = False) Then
				If (BaseClasses.Data.BaseTable.Equals(value, defaultValue)) Then
					bag.Remove(itemName)
					Exit Sub
				End If
			End If
			' The table is stored as an XML string, so only a string goes into the bag. The
			' Nothing default means it is always written once it differs from defaultValue.
			Dim xmlValue As String = BaseClasses.Data.BaseTable.SerializeToXml(value)
			SaveItem(bag, itemName, xmlValue, Nothing)
		End If
	End Sub
#End Region

#Region "Restoring Data"

	Public Shared Function GetString(ByVal bag As StateBag, ByVal itemName As String, ByVal defaultValue As String) As String
		Dim savedString As Object = bag.Item(itemName)
		If IsNothing(savedString) Then
			Return defaultValue
		Else
			Return CType(savedString, String)
		End If
	End Function

	Public Shared Function GetBoolean(ByVal bag As StateBag, ByVal itemName As String, ByVal defaultValue As Boolean) As Boolean
		Dim savedBoolean As Object = bag.Item(itemName)
		If IsNothing(savedBoolean) Then
			Return defaultValue
		Else
			Return CType(savedBoolean, Boolean)
		End If
	End Function

	Public Shared Function GetInt32(ByVal bag As StateBag, ByVal itemName As String, ByVal defaultValue As Int32) As Int32
		Dim savedInt32 As Object = bag.Item(itemName)
		If IsNothing(savedInt32) Then
			Return defaultValue
		Else
			Return CType(savedInt32, Int32)
		End If
	End Function

	Public Shared Function GetInt16(ByVal bag As StateBag, ByVal itemName As String, ByVal defaultValue As Int16) As Int16
		Dim savedInt16 As Object = bag.Item(itemName)
		If IsNothing(savedInt16) Then
			Return defaultValue
		Else
			Return CType(savedInt16, Int16)
		End If
	End Function

	Public Shared Function GetBaseTable(ByVal bag As StateBag, ByVal itemName As String, ByVal defaultValue As BaseClasses.Data.BaseTable) As BaseClasses.Data.BaseTable
		' Absence of the item means the default is returned, matching SaveItem, which removes the
		' item when it equals the default.
		Dim savedBaseTable As String = GetString(bag, itemName, Nothing)
		If IsNothing(savedBaseTable) Then
			Return defaultValue
		Else
			' Each call builds a new table from the stored XML, so changes to the returned object
			' are not saved until SaveItem is called again.
			Return BaseClasses.Data.BaseTable.DeserializeFromXml(savedBaseTable)
		End If
	End Function

#End Region

#Region "Viewstate bags"

	Public Shared Function GetKeys(ByVal bag As StateBag) As String()
		' This returns a snapshot copy, so the caller can add or remove bag items while looping
		' over the array.
		Dim result As String() = CType(Array.CreateInstance(GetType(String), bag.Keys.Count), String())
		bag.Keys.CopyTo(result, 0)
		Return result
	End Function

	Public Shared Function GetValues(ByVal bag As StateBag) As StateItem()
		' This returns a snapshot copy of the items, sized from the bag at call time.
		Dim result As StateItem() = CType(Array.CreateInstance(GetType(StateItem), bag.Values.Count), StateItem())
		bag.Values.CopyTo(result, 0)
		Return result
	End Function

#End Region


End Class


End Namespace
