' Loads an assembly info source file as text, exposes its attribute values as editable properties,
' and writes changed values back. Each property getter fills its field on first read by calling
' GetValue, which cuts out the text between an attribute locator and the next closing
' quote-parenthesis. Save sends every property through SetValue, which swaps the old value for the
' new one inside the same text, and then writes the file only when the text differs from the disk
' copy. The version helpers validate and normalize version strings and do not touch the file.
Option Explicit On
Option Strict On

Imports System.Text

Namespace Designer
'--------------------------------------------------------
' Description: Editor class for the assembly info file
'--------------------------------------------------------
Friend Class AssemblyInfoEditor
    ''' <summary>
    ''' The leading ": " makes each locator match the attribute after its assembly target prefix
    ''' rather than a bare attribute name; only the version locator lacks it.
    ''' </summary>
    Private Const _titleStr As String = ": AssemblyTitle(""" 'VB requires a colon
    Private Const _descriptionStr As String = ": AssemblyDescription("""
    Private Const _companyStr As String = ": AssemblyCompany("""
    Private Const _productStr As String = ": AssemblyProduct("""
    Private Const _copyrightStr As String = ": AssemblyCopyright("""
    Private Const _trademarkStr As String = ": AssemblyTrademark("""
    Private Const _cultureStr As String = ": AssemblyCulture("""
    Private Const _versionStr As String = "AssemblyVersion("""
    ''' <summary>
    ''' A value ends at the first quote-parenthesis after its locator, so a value that itself
    ''' contains that pair is cut short there.
    ''' </summary>
    Private Const _endValueStr As String = """)"
    ''' <summary>
    ''' Stays Nothing unless a path is resolved; Save checks this before writing anything.
    ''' </summary>
    Private _assemblyInfoPath As String = Nothing
    ''' <summary>
    ''' Starts empty rather than Nothing, so GetValue can search it before any file is loaded and
    ''' returns "".
    ''' </summary>
    Private _assemblyInfoContent As String = ""
    ''' <summary>
    ''' A Nothing field means "not yet read"; the getter then parses it from the content, and
    ''' setting a property to Nothing makes the next read parse again.
    ''' </summary>
    Private _title As String
    Private _description As String
    Private _company As String
    Private _product As String
    Private _copyright As String
    Private _trademark As String
    Private _culture As String
    Private _version As String

    Friend ReadOnly Property AssemblyInfoPath() As String
        Get
            Return _assemblyInfoPath
        End Get
    End Property
    Friend Property AssemblyInfoContent() As String
        Get
            Return _assemblyInfoContent
        End Get
        Set(ByVal value As String)
            _assemblyInfoContent = value
        End Set
    End Property

    Friend Property Title() As String
        Get
            If IsNothing(_title) Then
                _title = GetValue(_titleStr)
            End If

            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Friend Property Description() As String
        Get
            If IsNothing(_description) Then
                _description = GetValue(_descriptionStr)
            End If

            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Friend Property Company() As String
        Get
            If IsNothing(_company) Then
                _company = GetValue(_companyStr)
            End If

            Return _company
        End Get
        Set(ByVal value As String)
            _company = value
        End Set
    End Property

    Friend Property Product() As String
        Get
            If IsNothing(_product) Then
                _product = GetValue(_productStr)
                ' A missing or empty AssemblyProduct falls back to the application name, so Save
                ' will write that name into an empty attribute.
                If IsNothing(_product) OrElse _product.Length = 0 Then
                    _product = ApplicationFunctions.GetApplicationName()
                End If
            End If

            Return _product
        End Get
        Set(ByVal value As String)
            _product = value
        End Set
    End Property

    Friend Property Copyright() As String
        Get
            If IsNothing(_copyright) Then
                _copyright = GetValue(_copyrightStr)
                If IsNothing(_copyright) OrElse _copyright.Length = 0 Then
                    _copyright = "Copyright © " & DateTime.Now.ToString("yyyy") & ". All rights reserved."
                End If
            End If

            Return _copyright
        End Get
        Set(ByVal value As String)
            _copyright = value
        End Set

    End Property

    Friend Property Trademark() As String
        Get
            If IsNothing(_trademark) Then
                _trademark = GetValue(_trademarkStr)
            End If

            Return _trademark
        End Get
        Set(ByVal value As String)
            _trademark = value
        End Set
    End Property

    Friend Property Culture() As String
        Get
            If IsNothing(_culture) Then
                _culture = GetValue(_cultureStr)
            End If

            Return _culture
        End Get
        Set(ByVal value As String)
            _culture = value
        End Set
    End Property
    Friend Property Version() As String
        Get
            If IsNothing(_version) Then
                _version = GetValue(_versionStr)
            End If

            Return _version
        End Get
        Set(ByVal value As String)
            _version = value
        End Set
    End Property
    Friend Sub New()
        ' Without an open application both path and content keep their defaults, and Save writes
        ' nothing.
        If ApplicationFunctions.IsApplicationOpen() Then
            Dim appType As SharedUtils.ApplicationProjectType
            Dim projectDir As String
            Dim appTypeStr As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            appType = SharedUtils.GetAppTypeNum(appTypeStr)

            projectDir = "My Project"
            ' Web sites keep the file under App_Code; all others use "My Project".
            If (appType = SharedUtils.ApplicationProjectType.WebSite) Then
                ' Web sites keep the file in App_Code; every other project type keeps it in "My
                ' Project".
                projectDir = "App_Code"
            End If

            ' Builds <application dir>\<projectDir>\AssemblyInfo.<code extension>; the path is
            ' kept even when the file does not exist.
            _assemblyInfoPath = IO.Path.Combine(SharedUtils.GetApplicationDirectory, projectDir, "AssemblyInfo." & CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage))

            If (IO.File.Exists(_assemblyInfoPath)) Then
                _assemblyInfoContent = SharedUtils.GetFileContent(_assemblyInfoPath)
            End If
        End If
    End Sub

    Friend Sub New(ByVal assemblyInfoPath As String)
        ' The path is recorded only for an existing file, so an editor built on a missing path
        ' never saves.
        If (IO.File.Exists(assemblyInfoPath)) Then
            _assemblyInfoPath = assemblyInfoPath
            _assemblyInfoContent = SharedUtils.GetFileContent(assemblyInfoPath)
        End If
    End Sub

    ''' <summary>
    ''' Check for a valid version number.
    ''' Data Format - (major.minor[.build])
    ''' Major and minor can contain values from 0 to 255.
    ''' Build can be * or contain values from 0 to 65534.
    ''' </summary>
	Public Function CheckVersionNumber(ByVal versionStr As String) As Boolean
		Dim versionParts() As String
		' GetVersionParts fills versionParts through ByRef and does the structural check; the
		' range check runs only when that passes.
		Dim checked As Boolean = GetVersionParts(versionStr, versionParts)
		If (checked) Then
			checked = CheckVersionNumber(versionParts)
		End If

		Return checked
	End Function

	Private Function GetVersionParts(ByVal versionStr As String, ByRef versionParts() As String) As Boolean
		Dim checked As Boolean = True

		' "1.2.*" splits into three parts; four or more parts are rejected at once.
		versionParts = versionStr.Split(".".ToCharArray())
		If versionParts.Length > 3 Then
			checked = False
		Else
			'Now just check with the Version check to make sure anything not allowed
			'by us gets flagged by .Net's Version class (like wrong values)
			Try
                ' Removing ".*" lets the wildcard through the Version parse, e.g. "1.2.*" parses
                ' as "1.2"; a single part such as "1" fails because Version needs at least major
                ' and minor.
                Dim dummyVersion As New Version(versionStr.Replace(".*", ""))
			Catch ex As Exception
				checked = False
			End Try
		End If

		Return checked
	End Function

	''' <summary>
	''' Checks each part separately: "1.300" fails because 300 is above 255, and "1.2.70000" fails
	''' because the build limit is 65534.
	''' </summary>
	Private Function CheckVersionNumber(ByVal versionParts() As String) As Boolean
		Dim checked As Boolean = True
		Dim versionInt As Integer

		If versionParts.Length > 0 AndAlso Not versionParts(0) Is Nothing Then
			Try
				versionInt = Convert.ToInt32(versionParts(0))
				If versionInt < 0 OrElse versionInt > 255 Then
					checked = False
				End If
			Catch ex As Exception
				checked = False
			End Try
		End If

		If versionParts.Length > 1 AndAlso Not versionParts(1) Is Nothing Then
			Try
				versionInt = Convert.ToInt32(versionParts(1))
				If versionInt < 0 OrElse versionInt > 255 Then
					checked = False
				End If
			Catch ex As Exception
				checked = False
			End Try
		End If

		If versionParts.Length > 2 AndAlso Not versionParts(2) Is Nothing Then
			Try
				' A wildcard build is accepted as is and skips the numeric conversion.
				If versionParts(2).Trim <> "*" Then
					versionInt = Convert.ToInt32(versionParts(2))
					If versionInt < 0 OrElse versionInt > 65534 Then
						checked = False
					End If
				End If
			Catch ex As Exception
				checked = False
			End Try
		End If

		Return checked
	End Function
	''' <summary>
	''' Returns "" for any string that fails the structural check; the ranges are not checked here.
	''' </summary>
	Public Function GetValidVersionString(ByVal versionStr As String) As String
		Dim versionParts() As String
		Dim checked As Boolean = GetVersionParts(versionStr, versionParts)
		If (checked) Then
			Return GetValidVersionString(versionParts)
		End If

		Return ""
	End Function

	''' <summary>
	''' Joins the trimmed version parts with dots.
	''' </summary>
	Private Function GetValidVersionString(ByVal versionParts() As String) As String
		' Trimming removes stray spaces, so parts "1", " 2", "* " are joined as "1.2.*".
		Dim version As New Text.StringBuilder

		If versionParts.Length > 0 AndAlso Not versionParts(0) Is Nothing Then
			version.Append(versionParts(0).Trim)
		End If

		If versionParts.Length > 1 AndAlso Not versionParts(1) Is Nothing Then
			version.Append("." & versionParts(1).Trim)
		End If

		If versionParts.Length > 2 AndAlso Not versionParts(2) Is Nothing Then
			version.Append("." & versionParts(2).Trim)
		End If

		Return version.ToString()
	End Function
	Private Function GetValue(ByVal locatorStr As String) As String
		Dim start As Integer
		Dim [end] As Integer
		Dim value As String = ""
		' For <Assembly: AssemblyTitle("Foo")> the start moves past the locator, the end lands on
		' the closing quote-parenthesis, and "Foo" is returned. A missing attribute or an empty
		' value both give "".
		start = AssemblyInfoContent.IndexOf(locatorStr)
		If (start >= 0) Then
			start += locatorStr.Length
			[end] = AssemblyInfoContent.IndexOf(_endValueStr, start)
			If ([end] > start) Then
				value = AssemblyInfoContent.Substring(start, [end] - start)
			End If
		End If

		Return value
	End Function

	Private Sub SetValue(ByVal locatorStr As String, ByVal value As String)
		Dim start As Integer
		Dim [end] As Integer
		Dim prevValue As String = ""
		start = AssemblyInfoContent.IndexOf(locatorStr)
		If (start >= 0) Then
			start += locatorStr.Length
			[end] = AssemblyInfoContent.IndexOf(_endValueStr, start)
			' Unlike GetValue this accepts end = start, so an empty attribute value can still be
			' filled in.
			If ([end] >= start) Then
				prevValue = AssemblyInfoContent.Substring(start, [end] - start)
				Dim oldStr As String = locatorStr & prevValue
				Dim newStr As String = locatorStr & value
				' String.Replace changes every occurrence of locator plus old value, and a missing
				' attribute is left unadded.
				AssemblyInfoContent = AssemblyInfoContent.Replace(oldStr, newStr)
			End If
		End If
	End Sub

	Friend Sub Save()
		SetValue(_titleStr, Title)
		SetValue(_descriptionStr, Description)
		SetValue(_companyStr, Company)
		SetValue(_productStr, Product)
		SetValue(_copyrightStr, Copyright)
		SetValue(_trademarkStr, Trademark)
		SetValue(_cultureStr, Culture)
		SetValue(_versionStr, Version)

		If Not IsNothing(AssemblyInfoPath) AndAlso Not IsNothing(AssemblyInfoContent) Then
			' Skips the write when nothing changed, so an unedited file is left alone.
			If Not DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(AssemblyInfoPath, AssemblyInfoContent) Then
				If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(AssemblyInfoPath, False, True, "saved", True) Then
					' Writes the whole updated text back to the same path as UTF-8.
					SharedUtils.WriteTextFile(AssemblyInfoPath, AssemblyInfoContent, False, True, "UTF8")
				End If
			End If
		End If
	End Sub

End Class
End Namespace
