' Declares the code telescope's state and fixed resource names: placeholder tokens, folder paths
' under a DesignerUI\CodeTelescope root, XML and HTML file names, display flags and loaded XML
' documents. A MustInherit helper repeats the same paths and adds a shared image list, a
' type-to-index map and an icon index enum. The HTML controller inherits that helper and adds an
' HtmlMap. Option Strict On requires explicit conversions throughout.
Option Strict On

Option Explicit On

Namespace DesignerUI

    Partial Friend Class CodeTelescope

        ''' <summary>
        ''' The ${...} tokens are kept as plain literal strings, so any text that searches for them
        ''' must match the dollar sign and braces exactly.
        ''' </summary>
        Friend Const CODE_TELESCOPE_CONTROL_NAME As String = "${ControlName}"
        Friend Const CODE_TELESCOPE_COMMENT As String = "${Comment}"
        Friend Const HtmlMapFileName As String = "htmlMap.xml"
        Friend WithEvents _mainFormInstance As GalvaVik.DesignerUI.Main.MainForm
        Friend Const CODE_TELESCOPE_TITLE As String = "${Title}"
        Friend _treeBuilder As CodeTelescopeTreeBuilder
        Friend _codeData As CodeTelescopeData
        Friend Const VbLanguage As String = "vb"
        Friend Const CSharpLanguage As String = "csharp"
        ''' <summary>
        ''' These folder paths begin and end with a backslash, so a file name can be appended
        ''' directly; each one repeats a constant in CodeTelescopeHelper, and the two must change
        ''' together.
        ''' </summary>
        Friend Const XmlFilesLocation As String = "\DesignerUI\CodeTelescope\XML\"
        Friend Const CodeTelescopeLocation As String = "\DesignerUI\CodeTelescope\"
        Friend Const HtmlFilesLocation As String = "\DesignerUI\CodeTelescope\Html\"
        Friend Const ImagesFoldersLocation As String = "\DesignerUI\CodeTelescope\Images\"
        ''' <summary>
        ''' Both commentary file name constants hold the same value, so changing only one makes them
        ''' diverge.
        ''' </summary>
        Friend Const MainAppLayerCommentaryFileName As String = "OverridesEventsProperties.xml"
        Friend _XmlSettingsFileName As String
        Friend _htmlFileName As String
        Friend Const DALCommentaryFileName As String = "OverridesEventsProperties.xml"
        Friend Const CommentTemplateFileName As String = "commentTemplate.html"
        Friend _isLoaded As Boolean
        Friend _isExpanded As Boolean
        Friend _selectedCode As String
        Friend _advancedMode As Boolean
        Friend _codeInserted As Boolean
        Friend _pageInfo As GalvaVik.Designer.W.PageInfo
        Friend _lastMousePosition As System.Drawing.Point
        Friend _isDragging As Boolean
        Friend _htmlFilePath As String
        Friend _htmlMapDocument As System.Xml.XmlDocument
        Friend _isRefreshing As Boolean
        Friend WithEvents newPictureBox As System.Windows.Forms.PictureBox
        Friend _settingsDocument As System.Xml.XmlDocument
        Friend _showEvents As Boolean
        Friend _showOverrides As Boolean
        Friend _showProperties As Boolean
        Friend _isUpdating As Boolean
        Friend _treeImageList As System.Windows.Forms.ImageList
        Friend _isInitialized As Boolean

    End Class

#Region " Helper classes "

    Friend MustInherit Class CodeTelescopeHelper
        Friend _mainFormIconPanelMap As AppExplorerIconPanel

        ' html files
        Friend Const CodeTelHtmlFileLocation As String = "\DesignerUI\CodeTelescope\Html\"

        ' images
        Friend Const ImagesFilesLocation As String = "\DesignerUI\CodeTelescope\Images\"

        ' xml
        Friend Const ConstXmlFilesLocation As String = "\DesignerUI\CodeTelescope\XML\"

        Friend Const ConstMainAppLayerComentaryFileName As String = "OverridesEventsProperties.xml"
        Friend Const ConstDALComentaryFileName As String = "OverridesEventsProperties.xml"
        Friend Const ConstPresLayerHierarchyFileName As String = "PresentationLayerHierarchy.xml"
        Friend Const ConstDALHierarchyFileName As String = "DataAccessLayerHierarchy.xml"

        ''' <summary>
        ''' A literal fragment, opening parenthesis included, named for tooltip text that contains
        ''' events.
        ''' </summary>
        Friend Const ConstToolTipTextContainsEventsKey As String = "(click"

        Friend Shared TreeViewImageList As System.Windows.Forms.ImageList
        Friend Shared TypeIndexMap As Hashtable

        ''' <summary>
        ''' Members count from zero in declared order, so blankIcon is 0, eventsIcon is 3 and
        ''' businessLayerIcon is 29; inserting a member shifts every later value.
        ''' </summary>
        Friend Enum IconIndices
            blankIcon
            classesIcon
            ccfIcon
            eventsIcon
            eventsDefinedIcon
            overridesIcon
            overridesDefinedIcon
            commonlyCustomizedFunctionsIcon
            propertiesIcon
            buttonIcon
            controlIcon
            fieldIcon
            filterIcon
            imageIcon
            labelsAndLiteralsIcon
            otherIcon
            recordIcon
            tableIcon
            fieldValueHyperlink
            applicationIcon
            folderIcon
            pageIcon
            tablesIcon
            viewsIcon
            customQueriesIcon
            storedProcedureIcon
            presentationLayerIcon
            dataAccessLayerIcon
            storedProceduresLayerIcon
            businessLayerIcon
        End Enum

    End Class

#Region " html controller "

    ''' <summary>
    ''' MustInherit, so its HtmlMap field is reached only through an instance of a derived class.
    ''' </summary>
    Friend MustInherit Class HtmlController : Inherits CodeTelescopeHelper
        Friend _htmlMap As HtmlMap

    End Class

#End Region
#End Region

End Namespace
