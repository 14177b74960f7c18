' Builds the list of predefined pages when constructed, by scanning every .xml file under the
' application directory. Each file goes through PredefinedPageInstantiator, with one SchemaManager
' shared by all files. Files under Data Access Layer, AppInfo.xml and the AzMan demo store file
' are skipped. GetAllPages returns the results as a typed array.
Imports GalvaVik.Designer.SchemaManagement
Imports System.Collections
Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.PageBuilder


Namespace Designer

	Friend Class PreDefinedPageScanner

		Friend Const CustomTemplateType As String = "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_"
		Friend Const CustomThemeName As String = "_GALVAVIK_DESIGNER_CUSTOM_THEME_"
		Friend Const CustomTableName As String = "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_"
		Friend Const CustomServerName As String = "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_"
		Friend Const CustomDatabaseName As String = "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_"

		Friend Sub New()
			' just by instantiating this object, it builds the pages list
		    ApplicationSourceDirectory = SharedUtils.GetApplicationDirectory()
		    InstantiateApplicationPages()
		End Sub

		Private Sub InstantiateApplicationPages()
			PopulatePagesList(True)
		End Sub

		''' <summary>
		''' Appends to PagesList without clearing it; only the constructor calls this, so the list
		''' is filled once.
		''' </summary>
		Private Sub PopulatePagesList(ByVal reset As Boolean)
			Dim srcDir As DirectoryInfo = New DirectoryInfo(ApplicationSourceDirectory)
			' True requests a recursive search for *.xml under the application directory.
			Dim componentFiles() As FileInfo = BaseClasses.Utils.FileUtils.FindFiles(srcDir, LayoutPagesSearchStr, True)
			Dim schemaMgr As SchemaManagement.SchemaManager = New SchemaManagement.SchemaManager()
			For Each componentFile As FileInfo In componentFiles
				Dim fullname As String = componentFile.FullName
				' Matches backslash-separated paths case-sensitively, so only exact folder and
				' file names are excluded.
				If fullname.Contains("\Data Access Layer\") Then
					Continue For
				End If
				If fullname.EndsWith("\AppInfo.xml") Then
					Continue For
                End If
                If fullname.EndsWith("\AzManDemoStore\AzManStore.xml") Then
                    Continue For
                End If

                Dim preDefinedPage As PredefinedPageInstantiator = New PredefinedPageInstantiator()
                ' Every remaining .xml file is treated as a page definition, and its properties
                ' are added even when they describe nothing usable.
                preDefinedPage.Initialize(componentFile.FullName, schemaMgr, True)
                Dim preDefinedPageProps As PreDefinedPageProperties = preDefinedPage.PreDefinedPageProps
				PagesList.Add(preDefinedPageProps)
			Next
		End Sub

		Friend Function GetAllPages() As PreDefinedPageProperties()
			' Copies the list into a new typed array, so changes to the array do not affect
			' PagesList.
			Return CType(Me.PagesList.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
		End Function

#Region "Private constants"
        Private Const LayoutPagesSearchStr As String = "*.xml"
#End Region

#Region "Private Member Variables"
		Private _ApplicationSourceDirectory As String
		''' <summary>
		''' 50 is only the starting capacity; the list grows as needed.
		''' </summary>
		Private _PagesList As New ArrayList(50)
#End Region

#Region "Properties"
		Private Property ApplicationSourceDirectory() As String
			Get
				Return _ApplicationSourceDirectory
			End Get
			Set(ByVal Value As String)
				_ApplicationSourceDirectory = Value
			End Set
		End Property

		Private ReadOnly Property PagesList() As ArrayList
			Get
				Return _PagesList
			End Get
		End Property
#End Region

	End Class

End Namespace
