''' <summary>
''' Defines three drag-and-drop tree items, for a header, a footer and a menu, each tied to a layout
''' file. When dropped, they produce a GEN:HEADER, GEN:FOOTER or GEN:MENU tag named "Headers",
''' "Footers" or "Menu". Their CanDrop checks read the "Layout" attribute of the component open in
''' the main form's current design page. Each check resolves that path and the item's own layout
''' file against the application path and strips the file extensions. It refuses the drop when both
''' point to the same file, so a layout cannot be placed inside itself. Clone rebuilds each item
''' through its constructor, so the name always returns to its fixed default.
''' </summary>
Friend Class HeaderTreeObject

    Inherits GalvaVik.DesignerUI.DragNDropObject

    Private _name As String
    Private _layoutFile As String
    Private _canDrop As Boolean

    Public Sub New(ByVal layoutFile As String, ByVal canDrop As Boolean)
        _name = "Headers"
        _layoutFile = layoutFile
        _canDrop = canDrop
    End Sub

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Overrides ReadOnly Property Names() As String()
        Get
            Return New String() {_name}
        End Get
    End Property

    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
        'case- when the layout being previewed/edited itself was the layout which was added as a header then dont allow drag drop

        Dim MainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        Dim currentPage As GalvaVik.DesignerUI.DesignAndPreviewPage = MainForm.CurrentDesignAndPreviewPage
        ' Resolves the edited component's layout to a full path under the application path, so
        ' that it can be compared with this header's layout file.
        Dim CurrentLayoutPath As String = currentPage.blockEditor.CompDef.GetSelfAttribute("Layout", Nothing)
        CurrentLayoutPath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), CurrentLayoutPath)
        Dim ext2 As String = BaseClasses.Utils.FileUtils.GetFileExtension(CurrentLayoutPath)
        ' Replace removes every occurrence of "." followed by the extension. Both sides are
        ' normalized this way, so they compare on directory and base name only.
        CurrentLayoutPath = CurrentLayoutPath.Replace("." & ext2, "")
        Dim ext3 As String
        Dim PanelLayoutFile As String = LayoutFile
        ' Every "..\" is stripped before resolving, so a layout file "..\Shared\Header.html" is
        ' resolved as "Shared\Header.html" under the application path.
        PanelLayoutFile = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), PanelLayoutFile.Replace("..\", ""))
        ext3 = BaseClasses.Utils.FileUtils.GetFileExtension(PanelLayoutFile)
        PanelLayoutFile = PanelLayoutFile.Replace("." & ext3, "")

        ' Compares the two paths with plain string equality after the same normalization. A match
        ' means the page being edited is this header's own layout, so the drop is refused.
        If CurrentLayoutPath = PanelLayoutFile Then
            Return False
        End If


        Return True

    End Function

    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "Header"
        End Get
    End Property

    Public Overrides ReadOnly Property FieldName() As String

        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableAliasName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Return New String() {"<GEN:HEADER Name=""" & _name & """ />"}
        End Get
    End Property

    Friend Function Clone() As HeaderTreeObject
        ' The constructor resets the name to "Headers", so a name set through the Name property is
        ' not carried into the clone.
        Dim headerTreeObject As HeaderTreeObject = New HeaderTreeObject(_layoutFile, _canDrop)
        Return headerTreeObject
    End Function

    Friend ReadOnly Property LayoutFile() As String
        Get
            Return _layoutFile
        End Get
    End Property

End Class

Friend Class FooterTreeObject

    Inherits GalvaVik.DesignerUI.DragNDropObject

    Private _name As String
    Private _layoutFile As String
    Private _canDrop As Boolean

    Public Sub New(ByVal layoutFile As String, ByVal canDrop As Boolean)
        _name = "Footers"
        ' An empty layoutFile leaves _layoutFile as Nothing. The empty-string check in CanDrop
        ' still treats it as empty, because the VB = operator compares Nothing as equal to "".
        If Not layoutFile = "" Then
            _layoutFile = layoutFile
        End If
        _canDrop = canDrop
    End Sub

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Overrides ReadOnly Property Names() As String()
        Get
            Return New String() {_name}
        End Get
    End Property

    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
        'case- when the layout being previewed/edited itself was the layout which was added as a footer then dont allow drag drop

        Dim MainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        Dim currentPage As GalvaVik.DesignerUI.DesignAndPreviewPage = MainForm.CurrentDesignAndPreviewPage
        Dim CurrentLayoutPath As String = currentPage.blockEditor.CompDef.GetSelfAttribute("Layout", Nothing)
        CurrentLayoutPath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), CurrentLayoutPath)
        Dim ext2 As String = BaseClasses.Utils.FileUtils.GetFileExtension(CurrentLayoutPath)
        CurrentLayoutPath = CurrentLayoutPath.Replace("." & ext2, "")
        Dim ext3 As String
        Dim PanelLayoutFile As String = LayoutFile
        ' With no layout file there is nothing to compare against, so the drop is allowed, even
        ' though the current layout path has already been resolved at this point.
        If PanelLayoutFile = "" Then
            Return True
        End If
        PanelLayoutFile = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), PanelLayoutFile.Replace("..\", ""))
        ext3 = BaseClasses.Utils.FileUtils.GetFileExtension(PanelLayoutFile)
        PanelLayoutFile = PanelLayoutFile.Replace("." & ext3, "")

        ' Uses the same comparison as the header: equal normalized paths mean the footer's own
        ' layout is open, so the drop is refused.
        If CurrentLayoutPath = PanelLayoutFile Then
            Return False
        End If

        Return True

    End Function

    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "Footer"
        End Get
    End Property

    Public Overrides ReadOnly Property FieldName() As String

        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableAliasName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Return New String() {"<GEN:FOOTER Name=""" & _name & """ />"}
        End Get
    End Property

    Friend Function Clone() As FooterTreeObject
        Dim footerTreeObject As FooterTreeObject = New FooterTreeObject(_layoutFile, _canDrop)
        Return footerTreeObject
    End Function

    Friend ReadOnly Property LayoutFile() As String
        Get
            Return _layoutFile
        End Get
    End Property

End Class

Friend Class MenuTreeObject

    Inherits GalvaVik.DesignerUI.DragNDropObject

    Private _name As String
    Private _layoutFile As String
    ''' <summary>
    ''' Read only by GetGenTagPrototype, which uses it to decide whether the menu is multi-level.
    ''' </summary>
    Private _panelTemp As GalvaVik.Designer.PanelTemplate
    Private _canDrop As Boolean

    Public Sub New(ByVal layoutFile As String, ByVal panelTemplate As GalvaVik.Designer.PanelTemplate, ByVal canDrop As Boolean)
        _name = "Menu"
        _layoutFile = layoutFile
        _panelTemp = panelTemplate
        _canDrop = canDrop
    End Sub

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Overrides ReadOnly Property Names() As String()
        Get
            Return New String() {_name}
        End Get
    End Property

    ''' <summary>
    ''' Performs the same self-reference check as the header and footer, including the early
    ''' acceptance when no layout file was given.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean

        Dim MainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        Dim currentPage As GalvaVik.DesignerUI.DesignAndPreviewPage = MainForm.CurrentDesignAndPreviewPage
        Dim CurrentLayoutPath As String = currentPage.blockEditor.CompDef.GetSelfAttribute("Layout", Nothing)
        CurrentLayoutPath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), CurrentLayoutPath)
        Dim ext2 As String = BaseClasses.Utils.FileUtils.GetFileExtension(CurrentLayoutPath)
        CurrentLayoutPath = CurrentLayoutPath.Replace("." & ext2, "")
        Dim ext3 As String
        Dim PanelLayoutFile As String = LayoutFile
        If PanelLayoutFile = "" Then
            Return True
        End If
        PanelLayoutFile = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", ""), PanelLayoutFile.Replace("..\", ""))
        ext3 = BaseClasses.Utils.FileUtils.GetFileExtension(PanelLayoutFile)
        PanelLayoutFile = PanelLayoutFile.Replace("." & ext3, "")

        If CurrentLayoutPath = PanelLayoutFile Then
            Return False
        End If

        Return True

    End Function

    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "Menu"
        End Get
    End Property

    Public Overrides ReadOnly Property FieldName() As String

        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableAliasName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Dim genTagPrototype As String = ""

            ' When the panel template is a multi-level menu and the MultiLevelMenu license feature
            ' is off, the prototype is one empty string, so no tag is inserted. A missing template
            ' or a single-level menu always gets the GEN:MENU tag.
            If PanelTemp IsNot Nothing AndAlso _
                PanelTemp.IsMultiLevelMenuPanel AndAlso _
                Not GalvaVik.Designer.LicenseFeatures.IsFeatureEnabled(GalvaVik.Designer.LicenseFeatures.Features.MultiLevelMenu) Then

                Return New String() {""}
            Else
                Return New String() {"<GEN:MENU Name=""" & _name & """ />"}
            End If
        End Get
    End Property

    Friend Function Clone() As MenuTreeObject
        ' Passes the same panel template and drop flag to the copy, and the name goes back to
        ' "Menu".
        Dim menuTreeObject As MenuTreeObject = New MenuTreeObject(_layoutFile, _panelTemp, _canDrop)
        Return menuTreeObject
    End Function

    Friend ReadOnly Property LayoutFile() As String
        Get
            Return _layoutFile
        End Get
    End Property

    Friend ReadOnly Property PanelTemp() As GalvaVik.Designer.PanelTemplate
        Get
            Return _panelTemp
        End Get
    End Property

End Class
