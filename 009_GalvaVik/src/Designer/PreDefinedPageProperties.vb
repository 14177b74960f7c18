Namespace Designer
   ' Use predefined app wizard pages (derived class of the prebuilt templates)	
   Friend Class PreDefinedPageProperties
      Friend Property Selected As Boolean   
      Friend Property DestinationLayoutPageName As String
	  Friend Property DestinationLayoutPageNumberAtTheEnd As Integer
      Friend Property DestinationDirectory As String  ' Not including page name    
      Friend Property DeviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large
      Private _ApplicationSourcePath As String

      Friend Property ApplicationSourceDirectory() As String
         Get
            Return _ApplicationSourcePath
         End Get
         Set(ByVal value As String)
            _ApplicationSourcePath = value
         End Set
      End Property

      ' For prebuilt pages
      ' Most of these are LayoutPageInfo related.  However, specifting the pages
      ' as LayoutPageInfo seems awkward right now.  Maybe we'll use LayoutPageInfo
      ' for both prebuilt pages and application wizard pages later one.
      '
      ' If SupportsManyToMany or UserDelete are on, then SupportsOneToMany must be on.      
      ' The four attribute names ApplicationSourcePath, TableName, DatabaseName, and 
      ' SupportsOneToMany needs to keep consistent with different objects such as
      ' Layout page, MLS file, CDF file, and LayoutPageInfo. 
      ' Another good description is in bugs.xls.

      Friend Property TableName As String
      Friend Property DatabaseName As String
      Friend Property DatabaseServerName As String
      Friend Property DatabaseServerDisplayName As String
      Friend Property TableType As Definition.TABLETYPES
	  Friend Property SupportsOneToMany As Boolean = False
	  Friend Property SupportsManyToMany As Boolean = False
      Friend Property RemoveTableDelete As Boolean = False
      Friend Property UserDelete As Boolean = False
      Friend Property ErrorMessage As String
      Friend Property IsReadOnly As Boolean = False
      Friend Property FileType As AlreadyUsedFile.FileType = AlreadyUsedFile.FileType.Other
	  Friend Property ForceInitialize As Boolean = False
      Friend Property MenuName As String ' this is a style name
      Friend Property PagePanelProps As PanelProperties
      Friend Property PanelProps As PanelProperties
      Friend Property PageDefinition As PageDefinition

      ''' <summary>
      ''' Both panel property sets are built from the same Hashtable instance, created with an
      ''' initial capacity of 100.
      ''' </summary>
      Friend Sub New()
         Dim newhash As New System.Collections.Hashtable(100)
         PagePanelProps = New PanelProperties(newhash)
         PanelProps = New PanelProperties(newhash)
      End Sub

      Friend ReadOnly Property DestinationLayoutPageDirectory() As String
         Get
            ' Stays Nothing when no source folder is set. Otherwise only DestinationDirectory is
            ' appended, e.g. "C:\App" and "Orders" give "C:\App\Orders".
            If (ApplicationSourceDirectory Is Nothing) Then
               Return (Nothing)
            End If
            Return IO.Path.Combine(ApplicationSourceDirectory, DestinationDirectory)
         End Get
      End Property

      Friend ReadOnly Property RedirectURL() As String
         Get
            ' Relative address one level up into the destination folder, always with forward
            ' slashes and .aspx, e.g. "Orders" and "List" give "../Orders/List.aspx".
            Return "../" + DestinationDirectory + "/" + DestinationLayoutPageName + ".aspx"
         End Get
      End Property

      Friend ReadOnly Property DestinationLaoutPageFullPath() As String
         Get
            ' The layout page and the CDF file share folder and base name and differ only in .html
            ' versus .xml, e.g. "C:\App\Orders\List.html". If the folder is Nothing, VB
            ' concatenation treats it as empty, so the result starts with "\".
            Return (DestinationLayoutPageDirectory + "\" + DestinationLayoutPageName + ".html")
         End Get
      End Property

      Friend ReadOnly Property DestinationCDFFullPath() As String
         Get
            Return (DestinationLayoutPageDirectory + "\" + DestinationLayoutPageName + ".xml")
         End Get
      End Property
   End Class
End Namespace
