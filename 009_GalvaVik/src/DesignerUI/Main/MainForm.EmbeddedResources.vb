' Loads the designer's toolbar, menu and docking images, and XML documents, from resources
' embedded in the assembly of the shared Instance form. LoadImages fills the form's image fields,
' mostly through LoadImageResource, and cuts the standard edit icons out of one 16-pixel strip
' with GetSubImage. Both shared loaders depend on Instance being set: they return Nothing when it
' is not, and they throw ArgumentException when a named resource is missing. The XML loader closes
' its stream after parsing, while each image keeps its stream.
#Region "Imports statements"

Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports GalvaVik.DesignerRunTime.DesignerUtilities
Imports GalvaVik.DesignerBaseClasses
Imports GalvaVik.DesignerPages
Imports GalvaVik.Common
Imports GalvaVik.Admin
Imports System.Xml.XPath
Imports GalvaVik.CsUtilities
Imports GalvaVik.ComponentFactory.Krypton.Toolkit
Imports GalvaVik.Studio.Common.Monitor
Imports System.Web.UI
Imports System.Web
Imports GalvaVik.IMLParser.Generated
Imports GalvaVik.CommonUtilities.PathUtilities
Imports Microsoft.VisualBasic.FileIO
Imports DeployLX.Licensing.v5
Imports GalvaVik.Utilities.Editor
Imports GalvaVik.Studio.Common

#End Region

#Region "Designer UI code"

Namespace DesignerUI.Main
    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form

        ' Toolbar image buttons
        Private Sub LoadImages()
            ' toolbar
            imageNew = LoadImageResource("DesignerToolbarNewPage.png")
            ' Every LoadImageResource call builds a separate Image, even for the same file name
            ' (open.gif, DesignerToolbarDeploy.png and toolbar_panel_wizard.gif are each loaded
            ' twice), so disposing one field never affects another.
            imageNewApplication = LoadImageResource("DesignerToolbarNewApplication.png")
            imageOpenApplication = LoadImageResource("open.gif")
            imageEditApplication = LoadImageResource("toolbar_edit_application.gif")
            imageNewTable = LoadImageResource("table_add.png")
            imageNewColumn = LoadImageResource("column_add.png")
            imageNewRow = LoadImageResource("row_add.png")
            imageSave = LoadImageResource("disk_blue.gif")
            imageCreatePages = LoadImageResource("ASPXDefaultMaster.gif")
            imageAddPanel = LoadImageResource("toolbar_panel_wizard.gif")
            imageConfigureMenus = LoadImageResource("toolbar_configure_menu.gif")
            imageRoleBasedSecurity = LoadImageResource("toolbar_security.gif")
            imageEmailServerSetup = LoadImageResource("toolbar_setup_email_server.gif")
            imageMenuStartPage = LoadImageResource("aspx_start.gif")
            imageConfigurePage = LoadImageResource("toolbar_configure_page.gif")
            imageComponentBindings = LoadImageResource("toolbar_component_bindings.gif")
            imageDeletePage = LoadImageResource("toolbar_delete_page.gif")
            imageRefreshTree = LoadImageResource("toolbar_refresh.gif")
            imageVisualStudioIcon = LoadImageResource("VisualStudioIcon.gif")
            imageVisualStudio2010Icon = LoadImageResource("VisualStudio2010Icon.gif")
            imageVisualStudio2012Icon = LoadImageResource("VisualStudio2012Icon.gif")


            imageDeployIcon = LoadImageResource("DesignerToolbarDeploy.png")
            imageScanTables = LoadImageResource("schema_scan_for_changes.gif")
            imageAcceptSchemaChanges = LoadImageResource("schema_accept_changes.gif")
            imageAcceptAllSchemaChanges = LoadImageResource("schema_accept_all_changes.gif")
            ' This field is taken from the tab image list rather than from a resource, so
            ' imglistTabImages must already hold at least three images when LoadImages runs;
            ' otherwise Images(2) throws.
            imageCodeTelescope = Me.imglistTabImages.Images(2)
            imageCodeCustomization = LoadImageResource("text_code.gif")
            imageCodeDocumentation = LoadImageResource("CodeDocs.gif")
            imageCreateQuery = LoadImageResource("query.gif")
            imageGenerate = LoadImageResource("gear2.gif")
            imageRun = LoadImageResource("toolbar_run.gif")
            imageAppInfo = LoadImageResource("app_info.gif")
            imageMsiInstaller = LoadImageResource("msi_install.gif")
            imageHelp = LoadImageResource("toolbar_help.png")
            imageExclamation = LoadImageResource("troubleshoot.gif")
            imageHelpContents = LoadImageResource("help_contents.gif")
            imageSearchKnowledgeBase = LoadImageResource("icon_view.gif")
            imagePdf = LoadImageResource("pdf.gif")
            imageHtml = LoadImageResource("html.gif")
            imageShoppingCart = LoadImageResource("shoppingcart.gif")
            imageVideos = LoadImageResource("videos.gif")
            imageSupport = LoadImageResource("support.gif")
            imageComponentProperties = LoadImageResource("toolbar_pageproperties.gif")
            imagePanelProperties = LoadImageResource("toolbar_panel_wizard.gif")
            imageMoveRight = LoadImageResource("arrow_right_blue.png")
            imageMoveLeft = LoadImageResource("arrow_left_blue.png")
            imageMoveUp = LoadImageResource("arrow_up_blue.png")
            imageMoveDown = LoadImageResource("arrow_down_blue.png")
            imageTriangleDown = LoadImageResource("move_down.png")

            imageOpen = LoadImageResource("open.gif")
            imageDeploy = LoadImageResource("DesignerToolbarDeploy.png")

            ' Visual Studio Integration
            imageDocumentationDialog = LoadImageResource("GalvaVikLogo.gif")

            ' Edition Icons
            imageEditionIconEnterprise = LoadImageResource("EditionIconEnterprise.gif")
            ' The free-edition field is filled from the trial icon resource.
            imageEditionIconFree = LoadImageResource("EditionIconTrial.gif")
            imageTablesAndFields = LoadImageResource("TablesAndFields.gif")

            ' docking images
            Me._dockingImages = Crownwood.DotNetMagic.Common.ResourceHelper.LoadBitmapStrip( _
                Me.GetType(), _
                "DockingImages.bmp", _
                New Size(16, 16), _
                New Point(0, 0))

            ' Standard16.gif is a horizontal strip of 16x16 icons that GetSubImage addresses by
            ' zero-based position.
            Dim imageBuiltInToolbarImages As Image = LoadImageResource("Standard16.gif")

            ' For index 3 and a 16x16 size, GetSubImage copies the source rectangle at x = 3 * 16
            ' = 48, y = 0, width 16, height 16.
            Me.imageCut = Me.GetSubImage(imageBuiltInToolbarImages, 3, New Size(16, 16))
            Me.imageCopy = Me.GetSubImage(imageBuiltInToolbarImages, 4, New Size(16, 16))
            Me.imagePaste = Me.GetSubImage(imageBuiltInToolbarImages, 5, New Size(16, 16))
            Me.imageDelete = Me.GetSubImage(imageBuiltInToolbarImages, 6, New Size(16, 16))
            Me.imageCancel = Me.GetSubImage(imageBuiltInToolbarImages, 6, New Size(16, 16))
            Me.imageUndo = Me.GetSubImage(imageBuiltInToolbarImages, 8, New Size(16, 16))
            Me.imageRedo = Me.GetSubImage(imageBuiltInToolbarImages, 9, New Size(16, 16))
            Me.imageOverride = Me.GetSubImage(imageBuiltInToolbarImages, 59, New Size(16, 16))
            Me.imageStoredProcedures = Me.GetSubImage(imageBuiltInToolbarImages, 58, New Size(16, 16))
            ' Disposing the strip is possible here because every GetSubImage result is a new
            ' bitmap that already holds its own copy of the pixels.
            imageBuiltInToolbarImages.Dispose()
        End Sub

        ''' <summary>
        ''' Resolves imageName against the manifest resources of the assembly that defines
        ''' Instance's runtime type, so the name must match the embedded resource name exactly.
        ''' </summary>
        Public Shared Function LoadImageResource(ByVal imageName As String) As System.Drawing.Image
            ' Without Instance there is no assembly to search, so callers get Nothing instead of
            ' an exception.
            If IsNothing(Instance) Then Return Nothing ' defensive coding

            Dim returnImage As Image

            Dim imageStream As Stream = Instance.GetType().Assembly.GetManifestResourceStream(imageName)

            ' GetManifestResourceStream returns Nothing for an unknown name, and that is turned
            ' into an ArgumentException naming the missing resource.
            If IsNothing(imageStream) Then
                Throw New ArgumentException("The specified resource does not exist: " & imageName)
            End If

            ' GDI+ requires the stream to stay open for the lifetime of an Image created from it,
            ' so imageStream is not closed here.
            returnImage = Image.FromStream(imageStream)

            Return returnImage

        End Function

        ''' <summary>
        ''' Parses an embedded XML resource into a new XmlDocument, with the same Instance guard and
        ''' missing-name rule as LoadImageResource.
        ''' </summary>
        Friend Shared Function LoadXmlDocumentResource(ByVal fileName As String) As XmlDocument
            If IsNothing(Instance) Then Return Nothing ' defensive coding

            Dim xStream As Stream = Instance.GetType().Assembly.GetManifestResourceStream(fileName)

            If IsNothing(xStream) Then
                Throw New ArgumentException("The specified resource does not exist: " & fileName)
            End If

            Dim xmlDoc As New XmlDocument
            ' XmlDocument.Load reads the whole stream into the document, so the stream can be
            ' disposed as soon as loading ends.
            Using xStream
                xmlDoc.Load(xStream)
            End Using

            Return xmlDoc

        End Function

        ''' <summary>
        ''' Given several images side by side in a strip and an index,
        ''' return the single image at that position.
        ''' </summary>
        ''' <param name="index">index starting with 0 at the left of the strip.</param>
        Friend Function GetSubImage(ByVal images As Image, ByVal index As Integer, ByVal size As Size) As Image
            ' The caller owns the returned bitmap and is responsible for disposing it.
            Dim returnImage As Image

            ' The new bitmap has exactly the requested size, so only one cell of the strip is
            ' copied into it.
            returnImage = New Bitmap(size.Width, size.Height)
            Dim imageGraphics As Graphics = Graphics.FromImage(returnImage)

            ' The source rectangle begins at index * size.Width on the top row of the strip, and
            ' it is drawn at the bitmap's origin in pixel units.
            imageGraphics.DrawImage(images, 0, 0, New Rectangle(New Point(index * size.Width, 0), size), GraphicsUnit.Pixel)
            ' The Graphics object is released before the bitmap is returned, so the drawing is
            ' complete when the caller uses it.
            imageGraphics.Dispose()

            Return returnImage
        End Function

#Region "Menu"

        'File menu

        'Edit menu

        'View menu

#End Region

    End Class
End Namespace

#End Region
