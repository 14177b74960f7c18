' Holds the settings of one designer menu item: its normal and highlighted caption and link,
' output folder and file name, data source names, roles and binding flags. The link and the output
' location fill each other in lazily. When the folder or file name is blank, its getter takes it
' from the redirect link. A new item with no link gets one built from the folder and file name.
' The setters keep the highlighted text and link following the normal ones until the two are given
' different values.
Imports System.IO

Namespace Designer
	Class MenuProperties
		Friend Const TextField As String = "Text"
		Friend Const ValueField As String = "Value"

		Private _IsNew As Boolean = True
		Private _RedirectURLChanged As Boolean = False

		Private _MenuText As String = ""
		Private _MenuHighlightedText As String = ""


		Private _DestinationDirectory As String = ""


		Private _DestinationFileName As String = ""


		''' <summary>
		''' Nothing means no link has been assigned yet. Being Friend lets other code set the raw
		''' value without the setter's highlighted-link syncing.
		''' </summary>
		Friend _RedirectURL As String


		''' <summary>
		''' Nothing means never set, so the getter falls back to RedirectURL. The setter stores ""
		''' in place of Nothing, so once set the highlighted link stops following.
		''' </summary>
		Friend _MenuHighlightedRedirectURL As String

		Private _TableName As String = ""
		Private _ServerName As String = ""
		Private _DatabaseName As String = ""

		Private _FileListEnabled As Boolean = True

		Private _MenuItemName As String


		Private _MenuItemHilitedName As String



		Private _RequiredRoles As String

		Private _MenuItemBound As Boolean = False
		Private _MenuItemHighlightedBound As Boolean = False

		''' <summary>
		''' With application directory C:\App, folder Shared and name Home this gives
		''' C:\App\Shared\Home.html. The .xml path below differs only in extension.
		''' </summary>
		Friend ReadOnly Property DestinationLayoutFullPath() As String
			Get
				Return ApplicationSourcePath & "\" & DestinationDirectory & "\" & DestinationFileName & ".html"
			End Get
		End Property

		Friend ReadOnly Property DestinationCDFFullPath() As String
			Get
				Return ApplicationSourcePath & "\" & DestinationDirectory & "\" & DestinationFileName & ".xml"
			End Get
		End Property

		Friend ReadOnly Property ApplicationSourcePath() As String
			Get
				Return SharedUtils.GetApplicationDirectory()
			End Get
		End Property

		Friend Property IsNew() As Boolean
			Get
				Return _IsNew
			End Get
			Set(ByVal value As Boolean)
				_IsNew = value
			End Set
		End Property

		Friend Property RedirectURLChanged() As Boolean
			Get
				Return _RedirectURLChanged
			End Get
			Set(ByVal value As Boolean)
				_RedirectURLChanged = value
			End Set
		End Property


		Friend Property MenuText() As String
			Get
				Return _MenuText
			End Get
			Set(ByVal value As String)
				' The highlighted text follows while the two are equal. With both "Home", setting
				' "Start" changes both, but a highlighted "Home!" stays.
				If MenuText = MenuHighlightedText Then MenuHighlightedText = value
				_MenuText = value
			End Set
		End Property

		Friend Property MenuHighlightedText() As String
			Get
				Return _MenuHighlightedText
			End Get
			Set(ByVal value As String)
				_MenuHighlightedText = value
			End Set
		End Property

		Friend Property DestinationDirectory() As String
			Get
				' A blank folder is taken from the link's last directory part and cached, so
				' "../Shared/Home.aspx" gives "Shared". It stays blank without a link.
				If _DestinationDirectory Is Nothing OrElse _DestinationDirectory = "" Then
					If _RedirectURL IsNot Nothing AndAlso _RedirectURL <> "" Then
						_DestinationDirectory = Path.GetFileName(Path.GetDirectoryName(RedirectURL))
					End If
				End If
				Return _DestinationDirectory
			End Get
			Set(ByVal value As String)
				_DestinationDirectory = value
			End Set
		End Property

		Friend Property DestinationFileName() As String
			Get
				' Same lazy fill as the folder: "../Shared/Home.aspx" yields "Home".
				If _DestinationFileName Is Nothing OrElse _DestinationFileName = "" Then
					If _RedirectURL IsNot Nothing AndAlso _RedirectURL <> "" Then
						_DestinationFileName = Path.GetFileNameWithoutExtension(RedirectURL)
					End If
				End If
				Return _DestinationFileName
			End Get
			Set(ByVal value As String)
				_DestinationFileName = value
			End Set
		End Property

		Friend Property RedirectURL() As String
			Get
				' For a new item with no link, one is built and cached: folder Shared and file
				' Home give "../Shared/Home.aspx". The folder and file getters only read the link
				' when it is set, so they do not call back into this getter.
				If Me.IsNew AndAlso _RedirectURL Is Nothing Then
					Dim BaseName As String = Path.GetFileNameWithoutExtension(Me.DestinationFileName)

					_RedirectURL = "../" & DestinationDirectory & "/" & BaseName & ".aspx"
				End If

				Return _RedirectURL
			End Get
			Set(ByVal value As String)
				Dim temp As String = ""
				If value IsNot Nothing Then
					temp = value
				End If
				' The highlighted link is overwritten while it matches the current link. This
				' includes when it was never set, because its getter then returns RedirectURL
				' itself. Reading RedirectURL here may first build and cache a link for a new
				' item.
				If MenuHighlightedRedirectURL Is Nothing OrElse RedirectURL = MenuHighlightedRedirectURL Then
					MenuHighlightedRedirectURL = temp
				End If
				_RedirectURL = temp
			End Set
		End Property


		Friend Property MenuHighlightedRedirectURL() As String
			Get
				If _MenuHighlightedRedirectURL Is Nothing Then
					Return RedirectURL
				Else
					Return _MenuHighlightedRedirectURL
				End If
			End Get
			Set(ByVal value As String)
				Dim temp As String = ""
				If value IsNot Nothing Then
					temp = value
				End If
				_MenuHighlightedRedirectURL = temp
			End Set
		End Property


		Friend Property TableName() As String
			Get
				Return _TableName
			End Get
			Set(ByVal value As String)
				_TableName = value
			End Set
		End Property

		Friend Property ServerName() As String
			Get
				Return _ServerName
			End Get
			Set(ByVal value As String)
				_ServerName = value
			End Set
		End Property

		Friend Property DatabaseName() As String
			Get
				Return _DatabaseName
			End Get
			Set(ByVal value As String)
				_DatabaseName = value
			End Set
		End Property

		Friend Property FileListEnabled() As Boolean
			Get
				Return _FileListEnabled
			End Get
			Set(ByVal value As Boolean)
				_FileListEnabled = value
			End Set
		End Property

		Friend Property MenuItemName() As String
			Get
				Return _MenuItemName
			End Get
			Set(ByVal value As String)
				_MenuItemName = value
			End Set
		End Property


		Friend Property MenuItemHilitedName() As String
			Get
				Return _MenuItemHilitedName
			End Get
			Set(ByVal value As String)
				_MenuItemHilitedName = value
			End Set
		End Property


		Friend Property RequiredRoles() As String
			Get
				Return _RequiredRoles
			End Get
			Set(ByVal value As String)
				_RequiredRoles = value
			End Set
		End Property

		Friend Property MenuItemBound() As Boolean
			Get
				Return _MenuItemBound
			End Get
			Set(ByVal value As Boolean)
				_MenuItemBound = value
			End Set
		End Property

		Friend Property MenuItemHighlightedBound() As Boolean
			Get
				Return _MenuItemHighlightedBound
			End Get
			Set(ByVal value As Boolean)
				_MenuItemHighlightedBound = value
			End Set
		End Property
	End Class
End Namespace
