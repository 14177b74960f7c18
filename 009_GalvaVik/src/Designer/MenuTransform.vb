' Generates menu component files by running the menu XML templates through one of two compiled
' stylesheets: Menu.xsl for large devices and MenuMobile.xsl for small ones. Initialize must load
' the stylesheets before BuildMenu runs, because BuildXSLCT calls the shared transforms directly.
' BuildMenu stores its inputs in shared fields, then calls BuildXSLCT twice, once for the layout
' definition and once for the component binding file, each time exposing a new
' MenuTransformCodeGen to the stylesheet. The two outputs are combined into one component
' definition and written to the destination XML file. Because all working state is shared,
' overlapping builds would overwrite each other's inputs.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Collections
Imports GalvaVik.Designer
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
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
Friend Class MenuTransform

	Private Shared _preDefinedMenu As PredefinedMenuBuilder
	Private Shared _MenuCodeGen As MenuTransformCodeGen
	Private Shared _MenuItemList As ArrayList
	Private Shared _MenuPath As String
	Private Shared _XslArgs As XsltArgumentList
	Private Shared _XSLSettingsLarge As New XsltSettings(True, False)
	Private Shared _XSLResolverLarge As New XmlUrlResolver()
	Private Shared _XSLSettingsSmall As New XsltSettings(True, False)
	Private Shared _XSLResolverSmall As New XmlUrlResolver()
	Private Shared writer As StreamWriter

	Private Shared _XSLTransformLarge As XslCompiledTransform
	Private Shared _XSLTransformSmall As XslCompiledTransform
	''' <summary>
	''' Defaults to True until BuildMenu sets it, and is passed to each MenuTransformCodeGen.
	''' </summary>
	Private Shared _IsHorizontal As Boolean = True
	Private Shared _CBF As String
	Private Shared _HTML As String
    Private Shared _LayoutDef As String
    Private Shared _CBFDestFile As String
	Friend Shared Property ComponentBinding As Cdf.ComponentDefinition
	''' <summary>
	''' These flags keep Initialize from recompiling a stylesheet that is already loaded; each flag
	''' is set only after its Load returns without throwing.
	''' </summary>
	Private Shared _XSLLoadedLarge As Boolean = False
	Private Shared _XSLLoadedSmall As Boolean = False

	Private Shared Property preDefinedMenu As PredefinedMenuBuilder
		Get
			Return _preDefinedMenu
		End Get
		Set(ByVal value As PredefinedMenuBuilder)
			_preDefinedMenu = value
		End Set
	End Property

	Private Shared Property MenuCodeGen As MenuTransformCodeGen
		Get
			Return _MenuCodeGen
		End Get
		Set(ByVal value As MenuTransformCodeGen)
			_MenuCodeGen = value
		End Set
	End Property

	Private Shared Property MenuItemList As ArrayList
		Get
			Return _MenuItemList
		End Get
		Set(ByVal value As ArrayList)
			_MenuItemList = value
		End Set
	End Property

	Private Shared Property MenuPath As String
		Get
			Return _MenuPath
		End Get
		Set(ByVal value As String)
			_MenuPath = value
		End Set
	End Property

	Private Shared Property XslArgs As XsltArgumentList
		Get
			Return _XslArgs
		End Get
		Set(ByVal value As XsltArgumentList)
			_XslArgs = value
		End Set
	End Property

	Private Shared Property IsHorizontal As Boolean
		Get
			Return _IsHorizontal
		End Get
		Set(ByVal value As Boolean)
			_IsHorizontal = value
		End Set
	End Property

	Private Shared Property CBF As String
		Get
			Return _CBF
		End Get
		Set(ByVal value As String)
			_CBF = value
		End Set
	End Property
	Private Shared Property HTML As String
		Get
			Return _HTML
		End Get
		Set(ByVal value As String)
			_HTML = value
		End Set
	End Property
	Private Shared Property LayoutDef As String
		Get
			Return _LayoutDef
		End Get
		Set(ByVal value As String)
			_LayoutDef = value
		End Set
	End Property
	Private Shared Property CBFDestFile As String
		Get
			Return _CBFDestFile
		End Get
		Set(ByVal value As String)
			_CBFDestFile = value
		End Set
	End Property
	''' <summary>
	''' Loads each stylesheet at most once and prints the elapsed load time to the console. A failed
	''' Load throws to the caller and leaves its flag False, so the next call tries again.
	''' </summary>
	Friend Shared Sub Initialize()
		Dim OverwriteCache As Boolean = False

		Dim t As System.TimeSpan

		Dim start_time As DateTime = DateTime.Now

		If Not _XSLLoadedLarge Then
			_XSLTransformLarge = New XslCompiledTransform(OverwriteCache)
			_XSLTransformLarge.Load(SharedUtils.GetCombinedPath("PageTemplates", "", "Menu.xsl"), _XSLSettingsLarge, _XSLResolverLarge)
			_XSLLoadedLarge = True
		End If
		If Not _XSLLoadedSmall Then
			_XSLTransformSmall = New XslCompiledTransform(OverwriteCache)
			_XSLTransformSmall.Load(SharedUtils.GetCombinedPath("PageTemplates", "", "MenuMobile.xsl"), _XSLSettingsSmall, _XSLResolverSmall)
			_XSLLoadedSmall = True
		End If

		t = DateTime.Now.Subtract(start_time)
		System.Console.WriteLine("'''''''''LOADED MENU in" & t.TotalSeconds.ToString() & "SECONDS")
	End Sub

	''' <summary>
	''' Takes the destination from the predefined builder when one is given, and otherwise from the
	''' item list and path. The menu name is the last backslash-separated segment of that path.
	''' Returns without writing when the predefined menu is read-only and overwriting read-only
	''' files is not allowed, or when PageUtils.IsWriteAllowed rejects the binding file.
	''' </summary>
	Friend Shared Sub BuildMenu(ByRef preDefinedMenuBuilder As PredefinedMenuBuilder, ByVal MenuItemListObj As ArrayList, ByVal MenuPathObj As String,
				  ByVal IsHorizontalObj As Boolean, ByVal PageProperties() As PreDefinedPageProperties, _
				  Optional isMultiLevelMenu As Boolean = False, Optional ByVal overwrite As Boolean = True)
		Dim menuDefinition As Cdf.ComponentDefinition
		preDefinedMenu = preDefinedMenuBuilder
		MenuItemList = MenuItemListObj
		MenuPath = MenuPathObj
		IsHorizontal = IsHorizontalObj
		Dim xml As XmlDocument = New XmlDocument()
		Dim menuDestinationFilePath As String
		Dim chkSum As String
		Dim splitVar As String()
		If preDefinedMenu IsNot Nothing Then
			' Forward slashes are normalised first, so a path such as a/b/Menu.html yields
			' Menu.html as its last segment.
			Dim testSplit As String = preDefinedMenu.MenuDestinationFullPathName.Replace("/", "\")
			splitVar = testSplit.Split("\"c)
			If Not (preDefinedMenu.OverwriteReadonly) AndAlso preDefinedMenu.IsReadonly Then
				Exit Sub
			End If
			menuDestinationFilePath = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(preDefinedMenu.MenuDestinationFullPathName)
			CBFDestFile = preDefinedMenu.MenuCDFFullPathName

		ElseIf (MenuItemList IsNot Nothing) AndAlso (MenuPath IsNot Nothing) Then
			Dim testsplit1 As String = MenuPath.Replace("/", "\")
			splitVar = testsplit1.Split("\"c)
			' Without a predefined builder, the binding file sits beside the menu page; for
			' example, C:\App\Menu.html becomes C:\App\Menu.xml.
			CBFDestFile = MenuPath.Replace(".html", ".xml")
		End If

		If Not PageUtils.IsWriteAllowed(CBFDestFile, False, True, "saved", False) Then
			Exit Sub
		End If

		If isMultiLevelMenu Then
			' Multi-level menus register the generated items file in the site map section and use
			' the builder's device size, and their checksum is left empty.
			WebConfigSettings.UpdateSiteMapSection(Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), menuDestinationFilePath), True, "")
			LayoutDef = BuildXSLCT(StringUtils.InvariantUCase([Enum].GetName(GetType(PageType), PageType.LayoutDef)), CStr(splitVar.GetValue(splitVar.Length - 1)), "", "MultiLevelMenu", preDefinedMenuBuilder.DeviceSize)
			chkSum = ""
			CBF = BuildXSLCT(StringUtils.InvariantUCase([Enum].GetName(GetType(PageType), PageType.Cbf)), CStr(splitVar.GetValue(splitVar.Length - 1)), chkSum, "MultiLevelMenu", preDefinedMenuBuilder.DeviceSize)
		Else
			LayoutDef = BuildXSLCT(StringUtils.InvariantUCase([Enum].GetName(GetType(PageType), PageType.LayoutDef)), CStr(splitVar.GetValue(splitVar.Length - 1)), "", "Menu", Cdf.Constants.DeviceSizeEnum.Large)
			' The checksum joins the layout string's hash code and its length; for example, hash
			' 12345 and length 800 give 12345-800, which is then passed to the binding pass.
			chkSum = LayoutDef.GetHashCode() & "-" & LayoutDef.Length
			CBF = BuildXSLCT(StringUtils.InvariantUCase([Enum].GetName(GetType(PageType), PageType.Cbf)), CStr(splitVar.GetValue(splitVar.Length - 1)), chkSum, "Menu", Cdf.Constants.DeviceSizeEnum.Large)
		End If

		menuDefinition = New Cdf.ComponentDefinition()
		' The binding output becomes the definition, and the layout output is attached to it so
		' both are written as one file.
		menuDefinition.FromStrXml(CBF)
		menuDefinition.SetLayoutDefinition(LayoutDef, True)

		' An existing file is replaced only when overwrite is True, while a missing file is always
		' written.
		If (Not File.Exists(CBFDestFile)) OrElse overwrite Then
			If (Not File.Exists(CBFDestFile)) Then
				' For a new file, the configured default menu location is checked for the device
				' size. Large keeps the desktop option, and Small switches to the mobile one.
				Dim mynewpath As String = SharedUtils.GetApplicationDirectory() & "\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
				Dim menuDeviceSize As Cdf.Constants.DeviceSizeEnum = If(preDefinedMenu IsNot Nothing, preDefinedMenu.DeviceSize, Cdf.Constants.DeviceSizeEnum.Large)
				Select menuDeviceSize
					Case Cdf.Constants.DeviceSizeEnum.Large
					Case Cdf.Constants.DeviceSizeEnum.Small
						mynewpath = SharedUtils.GetApplicationDirectory() & "\" & AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
				End Select
				' When no default menu exists yet, this menu's relative path, with .ascx replaced
				' by .xml, becomes the default for its device size, and the settings are saved.
				If Not File.Exists(mynewpath) Then
					Dim menuRelPath As String = ""
					menuRelPath = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(
							SharedUtils.GetApplicationDirectory(), CBFDestFile).Replace(".ascx", ".xml")
					Select menuDeviceSize
						Case Cdf.Constants.DeviceSizeEnum.Large
							AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", menuRelPath, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
						Case Cdf.Constants.DeviceSizeEnum.Small
							AppInfoSettings.Current.SetOptionValue("DefaultMobileMenuLocation", menuRelPath, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
					End Select
					AppInfoSettings.Current.SaveAppSettings()
				End If
			End If
			menuDefinition.PrintToFile(CBFDestFile)
			PageCreator.PrettyXMLWriter(CBFDestFile)

			' Drops any cached copy so later readers load the file just written.
			CacheUtils.RemoveFile(CBFDestFile)
        End If
    End Sub

	''' <summary>
	''' Runs one pass of the menu stylesheet for the given device size over Menu.xml or
	''' MenuMobile.xml, passing OutputType, gCheckSum and gMenuType as parameters. Each pass gets
	''' its own MenuTransformCodeGen with a new empty collection. Any failure is rethrown with its
	''' inner exception, when present, in the message.
	''' </summary>
	Private Shared Function BuildXSLCT(ByVal OutputType As String, ByVal MenuName As String, ByVal CheckSum As String, ByVal MenuType As String, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
		Dim sw As StringWriter = New StringWriter
		Dim strData As String
		Dim xslFile As String
		Select deviceSize
			Case Cdf.Constants.DeviceSizeEnum.Small
				xslFile = SharedUtils.GetCombinedPath("PageTemplates", "", "MenuMobile.xml")
			Case Else
				xslFile = SharedUtils.GetCombinedPath("PageTemplates", "", "Menu.xml")
		End Select
		Dim menuItemCol As New ArrayList()
		Try
			MenuCodeGen = New MenuTransformCodeGen(preDefinedMenu, MenuItemList, menuItemCol, IsHorizontal, MenuName)
			XslArgs = New XsltArgumentList()
			XslArgs.AddParam("OutputType", "", OutputType)
			XslArgs.AddParam("gCheckSum", "", CheckSum)
			XslArgs.AddParam("gMenuType", "", MenuType)
			XslArgs.AddExtensionObject("urn:MenuTransformCodeGen", MenuCodeGen)
			Select deviceSize
				Case Cdf.Constants.DeviceSizeEnum.Small
					_XSLTransformSmall.Transform(xslFile, XslArgs, sw)
				Case Else
					_XSLTransformLarge.Transform(xslFile, XslArgs, sw)
			End Select
			strData = sw.ToString()
			Return strData
		Catch ex As Exception
			Throw New Exception("In Menu Transform " & If(ex.InnerException, ex).ToString())
		Finally
			sw.Close()
		End Try
	End Function

	''' <summary>
	''' These are the two output kinds; their upper-cased names are passed to the stylesheet as
	''' OutputType.
	''' </summary>
	<Reflection.ObfuscationAttribute(Exclude:=True, ApplyToMembers:=True)> Friend Enum PageType
		Cbf
		LayoutDef
	End Enum
End Class
End Namespace
