' Builds predefined layout pages around a PreDefinedPageProperties object and a
' ComponentDefinition (CDF) stored as <page>.xml beside the <page>.html layout. The CDF is loaded
' from disk in the constructor when it exists and may be kept, or is created by BindSelf from the
' panel type. WriteTemplate writes the html and records a checksum, and WriteCDF stamps that
' checksum into the CDF before writing the xml, so the template must be written first for the
' stamp to be current. Both writes skip a file that already holds identical text or that
' PageUtils.IsWriteAllowed refuses. The SetApplication methods register the page's .aspx URL with
' ApplicationFunctions for its device size.
Imports GalvaVik.Designer.SchemaManagement
Imports System.IO
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI


Namespace Designer

    Friend Class PreDefinedPageBuilder
        Implements HTMLUpdator

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Chains to the full constructor with overwriteCDF False, so an existing CDF file is
        ''' loaded.
        ''' </summary>
        Friend Sub New(ByVal predefinedPageProps As PreDefinedPageProperties, ByVal reportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack)
            MyClass.New(predefinedPageProps, False, reportStatusProc)
        End Sub

        ''' <summary>
        ''' With overwriteCDF True, or with no xml file, CdfComponent stays Nothing and BindSelf
        ''' builds a new definition in place of the saved one.
        ''' </summary>
        Friend Sub New(ByVal predefinedPageProps As PreDefinedPageProperties, ByVal overwriteCDF As Boolean, ByVal reportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack)
            Me.PreDefinedPageProps = predefinedPageProps
            Me.ReportStatusProc = reportStatusProc

            Dim layoutComponent As String = GetDestinationLayoutFilePath("xml")
            If File.Exists(layoutComponent) Then
                If Not overwriteCDF Then
                    CdfComponent = New ComponentDefinition(layoutComponent)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the record unchanged to satisfy HTMLUpdator.
        ''' </summary>
        Friend Function RestoreRecordInfo(ByVal record As RecordInfo) As RecordInfo Implements HTMLUpdator.RestoreRecordInfo
            Return record
        End Function

        ''' <summary>
        ''' Does nothing when a CDF was loaded. Otherwise it derives the title and release notes
        ''' from the panel type. For a table name X, "Edit Multiple Records" gives the title X and
        ''' the notes "Edit X records page.", and "Add One Record" gives "Add X". X is "Table" when
        ''' TablePropsList is Nothing.
        ''' </summary>
        Private Sub BindSelf()
            Dim releaseNotes As String = Nothing
            Dim pageTitle As String = Nothing
            If CdfComponent Is Nothing Then
                Dim PageName As String = PreDefinedPageProps.DestinationLayoutPageName
                Dim componentType As String = "Page"
                Dim layoutFolderName As String = Path.GetFileName(PreDefinedPageProps.DestinationLayoutPageDirectory)
                ' Relative path built from the last folder name only. For example, directory
                ' C:\App\Shared with page Login gives "Shared\Login.html".
                Dim layoutFilePath As String = layoutFolderName & "\" & PreDefinedPageProps.DestinationLayoutPageName & ".html"
                Dim tableName As String = ""
                If PreDefinedPageProps.PanelProps IsNot Nothing Then
                    If PreDefinedPageProps.PanelProps.PanelTemplateObj.IsRecordPanel _
                        OrElse PreDefinedPageProps.PanelProps.PanelTemplateObj.IsTablePanel Then
                        tableName = "Table"
                        If PreDefinedPageProps.PanelProps.TablePropsList IsNot Nothing Then
                            tableName = CommonUtils.ConvertDBNameToUIName(PreDefinedPageProps.PanelProps.TablePropsList.TableDef.TableName, True)
                        End If
                        If PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Add One Record" Then
                            releaseNotes = "Add " & tableName & " record page."
                            pageTitle = "Add " & tableName
                        ElseIf PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Edit One Record" Then
                            releaseNotes = "Edit " & tableName & " record page."
                            pageTitle = "Edit " & tableName
                        ElseIf PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Show One Record" Then
                            releaseNotes = "Show " & tableName & " record page."
                            pageTitle = "Show " & tableName
                        ElseIf PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Edit Multiple Records" Then
                            releaseNotes = "Edit " & tableName & " records page."
                            pageTitle = tableName
                        ElseIf PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Show Multiple Records" OrElse PreDefinedPageProps.PanelProps.PanelTemplateObj.PanelType = "Show Gallery" Then
                            releaseNotes = "Show " & tableName & " records page."
                            pageTitle = tableName
                        End If
                    End If
                End If
                ' Checked after the panel block, so Sign In, Sign Out and Page override anything
                ' set above. A type in neither list leaves the title and notes Nothing.
                If PreDefinedPageProps.PagePanelProps.PanelTemplateObj.PanelType = "Sign In" Then
                    releaseNotes = "Sign In page."
                    pageTitle = "Sign In"
                ElseIf PreDefinedPageProps.PagePanelProps.PanelTemplateObj.PanelType = "Sign Out" Then
                    releaseNotes = "Sign out confirmation page."
                    pageTitle = "Sign Out"
                ElseIf PreDefinedPageProps.PagePanelProps.PanelTemplateObj.PanelType = "Page" Then
                    ' Description comes from PanelProps, not PagePanelProps, so PanelProps must be
                    ' non-null for the "Page" type.
                    releaseNotes = PreDefinedPageProps.PanelProps.PanelTemplateObj.Description
                    pageTitle = PageName
                End If
                CdfComponent = PanelBuilder.CreateComponent(PageName, pageTitle, layoutFilePath, layoutFolderName, componentType, releaseNotes)
            End If
        End Sub

        ''' <summary>
        ''' The checksum is the string hash and the length joined by a dash; for example, hash -1234
        ''' and length 5000 give "-1234-5000". It is set even when the file write is skipped.
        ''' </summary>
        Private Sub WriteTemplate(ByVal srcContent As String)

            Dim layoutFileFullPath As String = GetDestinationLayoutFilePath("html")
            CheckSum = CStr(srcContent.GetHashCode()) & "-" & CStr(srcContent.Length)
            Dim layoutPagesDestinationDir As String = PreDefinedPageProps.DestinationLayoutPageDirectory
            ' The output directory is taken relative to the application directory, while the
            ' layout directory is used as given. Both are created if missing.
            Dim outputDir As String = Path.Combine(SharedUtils.GetApplicationDirectory, PreDefinedPageProps.DestinationDirectory)

            If Not Directory.Exists(layoutPagesDestinationDir) Then
                Directory.CreateDirectory(layoutPagesDestinationDir)
            End If

            If Not Directory.Exists(outputDir) Then
                Directory.CreateDirectory(outputDir)
            End If

            ' An identical file is left untouched, so its timestamp does not change.
            If Not PageUtils.AreFileAndStringIdentical(layoutFileFullPath, srcContent) Then
                If PageUtils.IsWriteAllowed(layoutFileFullPath, False, True, "saved", False) Then
                    SharedUtils.WriteTextFile(layoutFileFullPath, srcContent, False, True, "UTF8")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stamps the checksum from the last WriteTemplate call into the CDF. Without that call the
        ''' attribute is left as it was. CdfComponent must already be set by the constructor or
        ''' BindSelf.
        ''' </summary>
        Private Sub WriteCDF()
            If Not CheckSum Is Nothing Then
                CdfComponent.CreateOrUpdateSelfAttribute("CheckSum", CheckSum)
            End If

            Dim layoutFileFullPath As String = GetDestinationLayoutFilePath("xml")
            ' The comparison uses the serialised CDF, so an unchanged definition causes no write.
            If Not PageUtils.AreFileAndStringIdentical(layoutFileFullPath, CdfComponent.ToStrXml()) Then
                If PageUtils.IsWriteAllowed(layoutFileFullPath, False, True, "saved", False) Then
                    CdfComponent.PrintToFile(layoutFileFullPath)
                End If
            End If
        End Sub

        ''' <summary>
        ''' URL comes from the layout folder name plus the page name with .aspx, and is registered
        ''' for the page's DeviceSize.
        ''' </summary>
        Friend Sub SetApplicationSignInPage()
            Dim signInPageUrl As String = CommonUtils.GetApplicationPathURL(Path.GetFileName(PreDefinedPageProps.DestinationLayoutPageDirectory), PreDefinedPageProps.DestinationLayoutPageName & ".aspx")
            Dim businessRuleSignInPage As String = PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath
            ApplicationFunctions.SetSignInPage(PreDefinedPageProps.DeviceSize, signInPageUrl)
        End Sub

        ''' <summary>
        ''' Same URL rule as the sign-in page, registered as the forgot-user page.
        ''' </summary>
        Private Sub SetApplicationForgotUserPage()
            Dim forgotUserPageUrl As String = CommonUtils.GetApplicationPathURL(Path.GetFileName(PreDefinedPageProps.DestinationLayoutPageDirectory), PreDefinedPageProps.DestinationLayoutPageName & ".aspx")
            Dim businessRuleForgotUserPage As String = PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath
            ApplicationFunctions.SetForgotUserPage(PreDefinedPageProps.DeviceSize, forgotUserPageUrl)
        End Sub

        ''' <summary>
        ''' Same URL rule as the sign-in page, registered as the send-user-info page.
        ''' </summary>
        Private Sub SetApplicationSendUserInfoPage()
            Dim SendUserInfoPageUrl As String = CommonUtils.GetApplicationPathURL(Path.GetFileName(PreDefinedPageProps.DestinationLayoutPageDirectory), PreDefinedPageProps.DestinationLayoutPageName & ".aspx")
            Dim businessRuleSendUserInfoPage As String = PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath
            ApplicationFunctions.SetSendUserInfoPage(PreDefinedPageProps.DeviceSize, SendUserInfoPageUrl)
        End Sub

        ''' <summary>
        ''' Same URL rule as the sign-in page, registered as the signed-out page.
        ''' </summary>
        Friend Sub SetApplicationSignOutPage()
            Dim signOutpageUrl As String = CommonUtils.GetApplicationPathURL(Path.GetFileName(PreDefinedPageProps.DestinationLayoutPageDirectory), PreDefinedPageProps.DestinationLayoutPageName & ".aspx")
            Dim businessRuleSignOutPage As String = PreDefinedPageProps.PanelProps.PanelTemplateObj.FilePath
            ApplicationFunctions.SetSignedOutPage(PreDefinedPageProps.DeviceSize, signOutpageUrl)
        End Sub

        ''' <summary>
        ''' For example, directory D, page P and "xml" give D\P.xml. The constructor, WriteTemplate
        ''' and WriteCDF all use it, so the html and xml files sit side by side.
        ''' </summary>
        Private Function GetDestinationLayoutFilePath(ByVal extention As String) As String
            Return PreDefinedPageProps.DestinationLayoutPageDirectory & "\" & PreDefinedPageProps.DestinationLayoutPageName & "." & extention
        End Function

#Region "Private Member Variables"

        Private _PreDefinedPageProps As PreDefinedPageProperties
        Private _ReportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack
        Private _CdfComponent As ComponentDefinition
        ''' <summary>
        ''' Nothing until WriteTemplate runs.
        ''' </summary>
        Private _CheckSum As String = Nothing
#End Region

#Region "Properties"

        Friend Property PreDefinedPageProps() As PreDefinedPageProperties
            Get
                Return _PreDefinedPageProps
            End Get
            Set(ByVal Value As PreDefinedPageProperties)
                _PreDefinedPageProps = Value
            End Set
        End Property

        Friend Property ReportStatusProc() As SchemaManagement.StatusMessage.ReportStatusCallBack
            Get
                Return _ReportStatusProc
            End Get
            Set(ByVal Value As SchemaManagement.StatusMessage.ReportStatusCallBack)
                _ReportStatusProc = Value
            End Set
        End Property

        Private Property CdfComponent() As ComponentDefinition
            Get
                Return _CdfComponent
            End Get
            Set(ByVal Value As ComponentDefinition)
                _CdfComponent = Value
            End Set
        End Property

        Private Property CheckSum() As String
            Get
                Return _CheckSum
            End Get
            Set(ByVal Value As String)
                _CheckSum = Value
            End Set

        End Property

#End Region

    End Class
End Namespace
