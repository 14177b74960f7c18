Imports System.Reflection
Imports System.Runtime.InteropServices

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Partial Friend Class DesignAndPreviewPage
    Inherits System.Windows.Forms.UserControl

#Region "Progress Bar Enumeration"
    Public Delegate Sub ProgressBarPopulatorThreadCallBack(ByVal isDirty As Boolean, ByVal fromBuild As Boolean, ByVal timeMultiplier As Double)
#End Region

#Region "Events"
    'Marshalling of Events
    Public Delegate Sub DisableBrowserCallBack()
    Friend Delegate Sub DisableBrowserEventEventHandler()
    Public Delegate Sub RaiseDisableBrowserEventDelegate()
    Public Delegate Sub ReInitializeBrowserCallBack()

#End Region

    Partial Friend Class PageObject
        Public componentName As String


        Friend Sub New(ByVal cname As String)
            componentName = cname
        End Sub

        Friend Property Image() As Image
            Get
                ' The placeholder is loaded once and cached, so this getter never returns Nothing.
                ' Setting Nothing brings the placeholder back on the next read.
                If _Image Is Nothing Then
                    'Return No Image Available Image
                    _Image = MainForm.LoadImageResource("NoImageAvailable.gif")
                End If
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
            End Set
        End Property

        Friend Property SelectedImage() As Image
            Get
                Dim imageName As String = ""
                If _SelectedImage Is Nothing Then
                    'Pick correct selected image
                    Select Case componentType

                        Case "NoImageAvailable.gif"
                            imageName = "NoImageAvailable.gif"

                        Case TypeHeader
                            imageName = "PageSectionHeaderSelected.gif"

                        Case TypeMenu
                            imageName = "PageSectionMenuSelected.gif"

                        Case TypeSearchFilter
                            imageName = "PageSectionFiltersSelected.gif"

                        ' Search filters and filters share the same highlight image.
                        Case TypeFilter
                            imageName = "PageSectionFiltersSelected.gif"

                        Case TypeButtons
                            imageName = "PageSectionButtonsSelected.gif"

                        Case TypeTableRowButtons
                            imageName = "PageSectionRowButtonsSelected.gif"

                        ' The cache is empty at this point, so panels and third party controls get
                        ' Nothing unless an image was assigned through the setter.
                        Case TypePanel
                            'No need, TD's in Panels should be set to same image
                            Return _SelectedImage

                        Case TypeThirdPartyControl
                            Return _SelectedImage

                        Case TypePageButtons
                            imageName = "PageSectionPageButtonsSelected.gif"

                        Case TypeFooter
                            imageName = "PageSectionFooterSelected.gif"

                        Case NoObject
                            imageName = "ConfiguratorNoPanelsOnPage.gif"

                        ' Unknown section types fall back to the placeholder image.
                        Case Else
                            imageName = "NoImageAvailable.gif"

                    End Select

                    ' The loaded image is cached. Later changes to componentType do not change it
                    ' until the property is set to Nothing.
                    _SelectedImage = MainForm.LoadImageResource(imageName)

                End If
                Return _SelectedImage
            End Get
            Set(ByVal value As Image)
                _SelectedImage = value
            End Set
        End Property
    End Class

    'F6377 - For the Goto menu items, we need structures that contains the actionname and menu item name
    Friend Class GotoItem

        'F6377 - Type of class to go to
        Friend customizationType As GotoItemType
        Friend ClassName As String
        Friend MethodName As String

        'F6377 - Goto what view of the form: Edit, View, Insert, etc.
        Friend ItemAction As GotoItemAction
        'F6377 - Action name - Edit Customization, View Customization, Insert Customization, Extension 1, etc.
        Friend ItemName As String

        'F6377 - Specify which menu this is for: Goto Code, Goto Docs, Goto CCW, etc.
        Friend MenuType As GotoMenuType

        'Code to search for
        Friend CodeToDisplay As String

        'True if the customization comes from the real section 1, and not a simulated one
        Friend IsFromSection1 As Boolean

        ''' <summary>
        ''' If not given, the item goes to the Goto Code menu, searches for no code and is not from
        ''' section 1.
        ''' </summary>
        Friend Sub New(ByVal vcustomizationType As GotoItemType, ByVal vClassName As String, ByVal vMethodName As String, ByVal vItemAction As GotoItemAction, ByVal vItemName As String, Optional ByVal vMenuType As GotoMenuType = GotoMenuType.GotoCode, Optional ByVal vCodeToDisplay As String = "", Optional ByVal vIsFromSection1 As Boolean = False)
            customizationType = vcustomizationType
            ClassName = vClassName
            MethodName = vMethodName
            ItemAction = vItemAction
            ItemName = vItemName
            MenuType = vMenuType
            CodeToDisplay = vCodeToDisplay
            IsFromSection1 = vIsFromSection1
        End Sub


    End Class

#Region "Scripting Menu related"
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Friend Enum GotoItemType

        'Goto Class
        PageClass

        'Go to a Table Control
        TableControlClass

        'Go to the Base Table Control
        BaseTableControlClass

        'Go to a Record Control
        RecordControlClass

        'Go to a Base Record Control
        BaseRecordControlClass

    End Enum

    <Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Friend Enum GotoItemAction
        Edit
        View
        Insert
        CCW
    End Enum

    <Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Friend Enum GotoMenuType
        None
        GotoCode
        GotoDocs
        GotoCCW
    End Enum
#End Region

    Friend Class MyExtendedBrowserControl
        Inherits WebBrowser
        ''' <summary>
        ''' 528 is 0x0210, the Win32 value of WM_PARENTNOTIFY; 2 is WM_DESTROY.
        ''' </summary>
        Private Const WM_PARENTNOTIFY As Integer = 528
        Private Const WM_DESTROY As Integer = 2

        Friend Event WBWantsToClose()

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' A WebBrowser receives WM_PARENTNOTIFY when one of its child windows is created or
        ''' destroyed. Here that message is the signal that the page inside has closed.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            Select Case m.Msg
                Case WM_PARENTNOTIFY
                    If DesignMode = False OrElse MyBase.DesignMode = False Then
                        ' Only a WParam exactly equal to WM_DESTROY raises the event. Other parent
                        ' notifications just fall through to the default handling below.
                        If CInt(m.WParam) = WM_DESTROY Then
                            RaiseEvent WBWantsToClose()
                        End If
                    End If

                    'Must call DefWndProc otherwise there is no navigation
                    DefWndProc(m)
                ' Every other message goes through the normal WebBrowser handling. WM_PARENTNOTIFY
                ' skips it and goes straight to DefWndProc.
                Case Else
                    MyBase.WndProc(m)
            End Select
        End Sub

        ''' <summary>
        ''' This does nothing unless both the main form and the current preview window exist, so a
        ''' late notification after teardown is ignored.
        ''' </summary>
        Private Sub FormClose() Handles Me.WBWantsToClose
            If MainForm.Instance IsNot Nothing AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.frmWB IsNot Nothing Then
                If Not Document Is Nothing Then
                    ' When IIS serves the preview, the document is replaced with an empty one
                    ' before the window is closed.
                    If WebServerUtils.UseIIS() Then
                        Dim vhtmlDoc As HtmlDocument = Document.OpenNew(True)
                        Document.Write("")
                    End If
                End If
                MainForm.Instance.CurrentDesignAndPreviewPage.frmWB.Close()
            End If
        End Sub
    End Class

End Class
End Namespace
