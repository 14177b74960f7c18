' Lets the user pick the start, error, forbidden, sign-in, forgot-user, send-user-info and
' sign-out pages of the generated application, for both the large and small device sizes, and
' writes the choices back through ApplicationFunctions. On first activation it walks the designer
' tree below the presentation layer node and keeps the page nodes that match no entry of
' GetInvalidStartPageList. Their relative paths go into the start, error and forbidden combo
' boxes, and then the stored values are added and selected. OK checks first for empty values and
' then for clashing pairs, shows the tab at fault and keeps the dialog open on failure; otherwise
' it saves and refreshes the tree and code editor. Load and FormClosed bracket the dialog's life
' by toggling MainForm.DialogIsOpen and passing the form to a shared SizeLocationUtils.
Imports System
Imports GalvaVik.Designer
Imports System.IO
Imports System.Windows.Forms
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.Main
Imports Constants = GalvaVik.Designer.Cdf.Constants

Imports GalvaVik.Designer.CdfWrapper
Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI
Friend Class ConfigureStartPageDialog

    ''' <summary>
    ''' Set once the Activated handler has filled the controls. Activated fires every time the
    ''' dialog regains focus, for example after one of its own message boxes closes, and without
    ''' this flag the page lists would be added to the combo boxes again.
    ''' </summary>
    Private _initialized As Boolean = False
    ''' <summary>
    ''' Shared, so every instance of the dialog uses this one helper: Load hands it the form through
    ''' InitializeForm, and FormClosed hands it the form again through SetValues.
    ''' </summary>
    Private Shared _sizeLoc As SizeLocationUtils = New SizeLocationUtils
   
    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns tree-style paths (backslash separated, with the presentation layer folder as
    ''' prefix). GetEligiblePages uses them as case-insensitive substring patterns against each page
    ''' node's FullPath. The list holds fixed shared and default pages, bare session page names, and
    ''' the configured sign-in and signed-out pages for both device sizes when they are set.
    ''' </summary>
    Friend Shared Function GetInvalidStartPageList() As String()
        Dim invalidPageList As New List(Of String)

        ' Disallow the autogen pages and pages which do not do their own input processing
        invalidPageList.Add("Presentation Layer (Pages)\Shared\LargeListSelector.aspx")
        ' These entries only match a node when its FullPath contains this exact "Presentation
        ' Layer (Pages)\" prefix text, because the test is a substring search and not a comparison
        ' of file names.
        invalidPageList.Add("Presentation Layer (Pages)\Shared\SelectFileToImport.aspx")
        invalidPageList.Add("Presentation Layer (Pages)\Shared\ImportData.aspx")
        invalidPageList.Add("Presentation Layer (Pages)\Shared\ExportFieldValue.aspx")
        invalidPageList.Add("Presentation Layer (Pages)\Shared\DateSelector.aspx")
        invalidPageList.Add("Presentation Layer (Pages)\default.aspx")

        ' Disallow the session-level pages. This list is not limited to just the ones
        ' set in the config file, but it is the easiest correct way.
        invalidPageList.Add("Sign In.aspx") ' This can't occur unless there is a Sign In page. 
        invalidPageList.Add("Sign In.aspx")   ' This can't occur unless there is a Sign In page. 
        ' An entry with no folder part matches a page of that file name in any folder, because any
        ' FullPath that contains the text is rejected.
        invalidPageList.Add("Sign Out Confirmation.aspx")
        invalidPageList.Add("Sign Out Confirmation.aspx")

        ' Change any extra names to the network-style format
        If Not GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Large) Is Nothing Then
            ' Configured page settings use forward slashes relative to the presentation layer.
            ' They are turned into tree form to match FullPath, e.g. "Security/SignOut.aspx"
            ' becomes "Presentation Layer (Pages)\Security\SignOut.aspx". A Nothing setting adds
            ' no entry.
            invalidPageList.Add("Presentation Layer (Pages)\" + _
                GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Large).Replace("/", "\"))
        End If

        ' Change any extra names to the network-style format
        If Not GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Large) Is Nothing Then
            invalidPageList.Add("Presentation Layer (Pages)\" + _
                GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Large).Replace("/", "\"))
        End If

        ' Change any extra names to the network-style format
        If Not GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Small) Is Nothing Then
            invalidPageList.Add("Presentation Layer (Pages)\" + _
                GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Small).Replace("/", "\"))
        End If

        ' Change any extra names to the network-style format
        If Not GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Small) Is Nothing Then
            invalidPageList.Add("Presentation Layer (Pages)\" + _
                GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Small).Replace("/", "\"))
        End If

        ' A new array is built on every call, so callers always see the current sign-in and
        ' signed-out settings.
        Return invalidPageList.ToArray
    End Function

    ''' <summary>
    ''' Population is deferred to the first activation, so the form is already shown while the tree
    ''' scan runs.
    ''' </summary>
    Private Sub ConfigureStartPageDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If (Not _initialized) Then
            ' Lets pending paint messages run, so the dialog appears fully drawn before the wait
            ' cursor and the tree scan.
            Application.DoEvents()
            Dim oldCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Me.InitializeControls()

            ' Initially hide the small tab
            Me.tabctrl.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabLarge, Me.tabSmall})
            ' Small-tab availability follows the Mobile license feature. A tab that is visible but
            ' disabled is skipped by the mobile checks in btnOk_Click, which test both Visible and
            ' Enabled.
            Me.tabSmall.Enabled = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Mobile)
            ' Depends on InitializeControls having run just before: the tab stays only when the
            ' mobile start combo shows a selection after SelectItem.
            Me.tabSmall.Visible = (Me.cmbMobileStartPage.Text <> "")
            If Me.tabSmall.Visible Then
                ' Selecting the small tab and then the large one visits both pages once and leaves
                ' the large tab in front.
                Me.tabctrl.SelectedIndex = 1
                Me.tabctrl.SelectedIndex = 0
            Else
                ' Once removed, the tab keeps Visible False, so btnOk_Click neither checks nor
                ' saves the mobile values.
                Me.tabctrl.TabPages.Remove(Me.tabSmall)
            End If
            ' Restores the cursor that was current before the scan.
            Cursor.Current = oldCursor
            _initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Depth-first, recursive collection of selectable pages into pageList. Aspx and Html nodes are
    ''' tested against the invalid list, Folder nodes are descended into, and nodes of any other
    ''' type are ignored together with their children. Items are appended in tree order and never
    ''' de-duplicated.
    ''' </summary>
    Private Shared Sub GetEligiblePages(ByVal node As DesignerTreeNode, ByRef pageList As ArrayList)

        ' A missing node or child collection ends this branch of the scan without adding anything,
        ' so a tree with no presentation layer node yields an empty list.
        If IsNothing(node) Then
            Return
        End If

        If IsNothing(node.Nodes) Then
            Return
        End If

        ' For each child node
        Dim childNode As DesignerTreeNode
        For Each childNode In node.Nodes
            ' if child node is a page, add its name to the list
            If childNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx Or childNode.NodeType = DesignerTreeNode.TreeNodeType.Html Then

                ' Make sure the page is allowed in the configuration
                Dim isValidStartPage As Boolean = True

                ' Built again for each page node met. That keeps the entries in step with the
                ' settings at scan time.
                Dim invalidPageList As String() = GetInvalidStartPageList()

                Dim invalidPage As String
                For Each invalidPage In invalidPageList
                    ' Both sides are upper-cased with the invariant culture, so the test ignores
                    ' case. For example ".../shared/dateselector.aspx" is rejected by the
                    ' "DateSelector.aspx" entry.
                    If StringUtils.InvariantUCase(childNode.FullPath).IndexOf(StringUtils.InvariantUCase(invalidPage)) >= 0 Then
                        isValidStartPage = False
                        ' Stopping at the first hit means the order of entries, and any entry that
                        ' appears more than once, does not change the result.
                        Exit For
                    End If
                Next

                If isValidStartPage Then
                    ' Strips the presentation layer node's text plus one separator character and
                    ' switches to forward slashes. With node text "Pages" and FullPath
                    ' "Pages\Shared\Home.aspx", Substring(6) gives "Shared\Home.aspx", stored as
                    ' "Shared/Home.aspx". This assumes FullPath starts with that node text
                    ' followed by one separator.
                    pageList.Add(childNode.FullPath.Substring(MainForm.Instance.objTreeView.PresentationLayerNode.Text.Length + 1).Replace("\", "/"))
                Else
                    ' In this case, do not include this child node as an eligible page,
                    ' but check its sub nodes in case one of them is a page
                    ' that should be added to the eligibility list.
                    GetEligiblePages(childNode, pageList)
                End If

                ' else if child node is folder, call this function recursively
            ElseIf childNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                ' Folders contribute nothing themselves, only the eligible pages found somewhere
                ' beneath them.
                GetEligiblePages(childNode, pageList)
            End If


        Next childNode

    End Sub

    ' Loads appropriate pages into combobox
    Private Sub InitializeControls()

        ' Set up the configuration data
        Dim defaultSharedFolder = "Shared"
        ' The defaults below are used only when ApplicationFunctions returns Nothing for a
        ' setting. Even then they are selected only if SelectItem finds them among the combo's
        ' items; otherwise it falls back to the first item, or to no selection.
        Dim defaultError = defaultSharedFolder + "/Show_Error.aspx"
        Dim defaultForbidden = defaultSharedFolder + "/Forbidden.aspx"

        ' These defaults sit under the security directory reported by ApplicationFunctions, joined
        ' with a forward slash like the other page values.
        Dim defaultSignIn As String = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/SignIn.aspx"
        Dim defaultForgotUser As String = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/ForgotUser.aspx"
        Dim defaultSendUserInfo As String = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/SendUserInfo.aspx"
        Dim defaultSignOut = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/SignOut.aspx"

        Dim defaultSignInMobile As String = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/SignInMobile.aspx"
        Dim defaultForgotUserMobile As String = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/ForgotUserMobile.aspx"
        Dim defaultSignOutMobile = GalvaVik.Designer.ApplicationFunctions.GetSecurityDirectory(False) + "/SignOutMobile.aspx"

        Dim defaultForbiddenMobile = defaultSharedFolder + "/ForbiddenMobile.aspx"

        ' One scan of the tree feeds all six start, error and forbidden combo boxes, so the large
        ' and small tabs start from the same list of candidates.
        Dim pageList As New ArrayList

        GetEligiblePages(MainForm.Instance.objTreeView.PresentationLayerNode, pageList)

        Dim page As String

        ' Only the start, error and forbidden combos, for both sizes, get the scanned pages. The
        ' sign-in, forgot-user, send-user-info and sign-out combos receive none of them here.
        For Each page In pageList
            ' Items are web ListItem objects. The ComboBox shows their ToString, which is the
            ' Text, so FindStringExact and the Text property work on the page path.
            Me.cmbStartPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))
            Me.cmbErrorPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))
            Me.cmbForbiddenPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))

            Me.cmbMobileStartPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))
            Me.cmbMobileErrorPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))
            Me.cmbMobileForbiddenPage.Items.Add(New System.Web.UI.WebControls.ListItem(page, page))

        Next

        Dim startPage As String
        ' Add the current selection if it is not already in the list
        startPage = GalvaVik.Designer.ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Large)
        If Me.cmbErrorPage.FindStringExact(startPage) < 0 Then
            Me.cmbStartPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(startPage, startPage))
        End If
        ' SelectItem picks the stored start page if it is now among the items, and otherwise the
        ' first item.
        Me.SelectItem(Me.cmbStartPage, startPage)

        startPage = GalvaVik.Designer.ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Small)
        ' Add the current selection if it is not already in the list
        If Me.cmbMobileErrorPage.FindStringExact(startPage) < 0 Then
            Me.cmbMobileStartPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(startPage, startPage))

        End If
        Me.SelectItem(Me.cmbMobileStartPage, startPage)


        ' Load config data

        Dim configPath As String
        configPath = SharedUtils.GetApplicationPath("", "Web.Config", "")

        Dim errorPage As String = Nothing
        Dim mobileErrorPage As String = Nothing
        Dim forbiddenPage As String
        Dim mobileForbiddenPage As String
        Dim signInPage As String
        Dim forgotUserPage As String
        Dim sendUserInfoPage As String
        Dim signOutPage As String

        Dim mobileSignInPage As String
        Dim mobileForgotUserPage As String
        Dim mobileSignOutPage As String

        ' Set the error page
        errorPage = GalvaVik.Designer.ApplicationFunctions.GetErrorPage(Constants.DeviceSizeEnum.Large)
        ' The same pattern repeats for each setting: a stored value missing from the list is
        ' inserted at index 0 and selected, so a value that was filtered out or no longer exists
        ' in the tree is kept and shown. With no stored value, the default is tried. E.g. a stored
        ' "Old/Err.aspx" absent from the tree becomes item 0 and the selection.
        If Not IsNothing(errorPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbErrorPage.FindStringExact(errorPage) < 0 Then
                Me.cmbErrorPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(errorPage, errorPage))
            End If
            Me.SelectItem(Me.cmbErrorPage, errorPage)
        Else
            Me.SelectItem(Me.cmbErrorPage, defaultError)
        End If
        mobileErrorPage = GalvaVik.Designer.ApplicationFunctions.GetErrorPage(Constants.DeviceSizeEnum.Small)
        If Not IsNothing(mobileErrorPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbMobileErrorPage.FindStringExact(mobileErrorPage) < 0 Then
                Me.cmbMobileErrorPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(mobileErrorPage, mobileErrorPage))
            End If
            Me.SelectItem(Me.cmbMobileErrorPage, mobileErrorPage)
        Else
            Me.SelectItem(Me.cmbMobileErrorPage, defaultError)
        End If

        ' Set the forbidden page
        forbiddenPage = GalvaVik.Designer.ApplicationFunctions.GetForbiddenPage(Constants.DeviceSizeEnum.Large)
        If Not IsNothing(forbiddenPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbForbiddenPage.FindStringExact(forbiddenPage) < 0 Then
                Me.cmbForbiddenPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(forbiddenPage, forbiddenPage))
            End If
            Me.SelectItem(Me.cmbForbiddenPage, forbiddenPage)
        Else
            Me.SelectItem(Me.cmbForbiddenPage, defaultForbidden)
        End If

        mobileForbiddenPage = GalvaVik.Designer.ApplicationFunctions.GetForbiddenPage(Constants.DeviceSizeEnum.Small)
        If Not IsNothing(mobileForbiddenPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbMobileForbiddenPage.FindStringExact(mobileForbiddenPage) < 0 Then
                Me.cmbMobileForbiddenPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(mobileForbiddenPage, mobileForbiddenPage))
            End If
            Me.SelectItem(Me.cmbMobileForbiddenPage, mobileForbiddenPage)
        Else
            ' The mobile forbidden page falls back to its own default under the shared folder,
            ' separate from the large one.
            Me.SelectItem(Me.cmbMobileForbiddenPage, defaultForbiddenMobile)
        End If


        ' Set the signin page
        signInPage = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Large)
        If Not IsNothing(signInPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbSignInPage.FindStringExact(signInPage) < 0 Then
                Me.cmbSignInPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(signInPage, signInPage))
            End If
            Me.SelectItem(Me.cmbSignInPage, signInPage)
        Else
            ' Unlike the start, error and forbidden combos, this one was given no scanned pages.
            ' The default only takes effect if it is already among its items; otherwise SelectItem
            ' picks the first item, which may be the inserted stored value, or nothing.
            Me.SelectItem(Me.cmbSignInPage, defaultSignIn)
        End If
        forgotUserPage = GalvaVik.Designer.ApplicationFunctions.GetForgotUserPage(Constants.DeviceSizeEnum.Large)
        If Not IsNothing(forgotUserPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbForgotUserPage.FindStringExact(forgotUserPage) < 0 Then
                Me.cmbForgotUserPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(forgotUserPage, forgotUserPage))
            End If
            Me.SelectItem(Me.cmbForgotUserPage, forgotUserPage)
        Else
            Me.SelectItem(Me.cmbForgotUserPage, defaultForgotUser)
        End If
        sendUserInfoPage = GalvaVik.Designer.ApplicationFunctions.GetSendUserInfoPage(Constants.DeviceSizeEnum.Large)
        If Not IsNothing(sendUserInfoPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbSendUserInfoPage.FindStringExact(sendUserInfoPage) < 0 Then
                Me.cmbSendUserInfoPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(sendUserInfoPage, sendUserInfoPage))
            End If
            Me.SelectItem(Me.cmbSendUserInfoPage, sendUserInfoPage)
        Else
            Me.SelectItem(Me.cmbSendUserInfoPage, defaultSendUserInfo)
        End If


        mobileSignInPage = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Small)
        If Not IsNothing(mobileSignInPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbMobileSignInPage.FindStringExact(mobileSignInPage) < 0 Then
                Me.cmbMobileSignInPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(mobileSignInPage, mobileSignInPage))
            End If
            Me.SelectItem(Me.cmbMobileSignInPage, mobileSignInPage)
        Else
            Me.SelectItem(Me.cmbMobileSignInPage, defaultSignIn)
        End If
        mobileForgotUserPage = GalvaVik.Designer.ApplicationFunctions.GetForgotUserPage(Constants.DeviceSizeEnum.Small)
        If Not IsNothing(mobileForgotUserPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbMobileForgotUserPage.FindStringExact(mobileForgotUserPage) < 0 Then
                Me.cmbMobileForgotUserPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(mobileForgotUserPage, mobileForgotUserPage))
            End If
            Me.SelectItem(Me.cmbMobileForgotUserPage, mobileForgotUserPage)
        Else
            Me.SelectItem(Me.cmbMobileForgotUserPage, defaultForgotUserMobile)
        End If

        ' Set the signout page
        signOutPage = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Large)
        If Not IsNothing(signOutPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbSignOutPage.FindStringExact(signOutPage) < 0 Then
                Me.cmbSignOutPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(signOutPage, signOutPage))
            End If
            Me.SelectItem(Me.cmbSignOutPage, signOutPage)
        Else
            Me.SelectItem(Me.cmbSignOutPage, defaultSignOut)
        End If

        mobileSignOutPage = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Small)
        If Not IsNothing(mobileSignOutPage) Then
            ' Add the current selection if it is not already in the list
            If Me.cmbMobileSignOutPage.FindStringExact(mobileSignOutPage) < 0 Then
                Me.cmbMobileSignOutPage.Items.Insert(0, New System.Web.UI.WebControls.ListItem(mobileSignOutPage, mobileSignOutPage))
            End If
            Me.SelectItem(Me.cmbMobileSignOutPage, mobileSignOutPage)
        Else
            Me.SelectItem(Me.cmbMobileSignOutPage, defaultSignOut)
        End If

        ' If the user table is not present, then disable all the sign-in page controls
        If Not GalvaVik.Designer.ApplicationFunctions.IsUserTablePresent() Then
            ' Disabling these combos also exempts them from the empty-value checks in btnOk_Click,
            ' which test Enabled. Their text is still passed to the setters on save.
            Me.cmbSignInPage.Enabled = False
            Me.cmbForgotUserPage.Enabled = False
            Me.cmbSendUserInfoPage.Enabled = False
            Me.cmbSignOutPage.Enabled = False

            Me.cmbMobileSignInPage.Enabled = False
            Me.cmbMobileForgotUserPage.Enabled = False
            Me.cmbMobileSignOutPage.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' FindStringExact ignores case, so "shared/show_error.aspx" selects an item displayed as
    ''' "Shared/Show_Error.aspx". With no match, the first item is chosen if any exist, and an empty
    ''' combo gets index -1, which clears its text.
    ''' </summary>
    Private Sub SelectItem(ByVal cmb As ComboBox, ByVal text As String)
        Dim index As Integer = cmb.FindStringExact(text)
        If index >= 0 Then
            cmb.SelectedIndex = index
        ElseIf cmb.Items.Count >= 1 Then
            cmb.SelectedIndex = 0
        Else
            cmb.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Each TextChanged handler clears the error marker that btnOk_Click set on its combo, so a
    ''' stale marker disappears as soon as the user edits or reselects that value.
    ''' </summary>
    Private Sub cmbStartPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStartPage.TextChanged
        Me.errProvider.SetError(Me.cmbStartPage, "")
    End Sub

    Private Sub cmbErrorPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbErrorPage.TextChanged
        Me.errProvider.SetError(Me.cmbErrorPage, "")
    End Sub

    Private Sub cmbForbiddinPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbForbiddenPage.TextChanged
        Me.errProvider.SetError(Me.cmbForbiddenPage, "")
    End Sub

    Private Sub cmbSignInPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSignInPage.TextChanged
        Me.errProvider.SetError(Me.cmbSignInPage, "")
    End Sub

    Private Sub cmbForgotUserPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbForgotUserPage.TextChanged
        Me.errProvider.SetError(Me.cmbForgotUserPage, "")
    End Sub

    Private Sub cmbSendUserInfoPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSendUserInfoPage.TextChanged
        Me.errProvider.SetError(Me.cmbSendUserInfoPage, "")
    End Sub
    Private Sub cmbSignOutPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSignOutPage.TextChanged
        Me.errProvider.SetError(Me.cmbSignOutPage, "")
    End Sub
    Private Sub cmbMobileStartPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileStartPage.TextChanged
        Me.errProvider.SetError(Me.cmbMobileStartPage, "")
    End Sub

    Private Sub cmbMobileErrorPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileErrorPage.TextChanged
        Me.errProvider.SetError(Me.cmbMobileErrorPage, "")
    End Sub
    Private Sub cmbMobileForbiddinPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileForbiddenPage.TextChanged
        Me.errProvider.SetError(Me.cmbMobileForbiddenPage, "")
    End Sub
    Private Sub cmbMobileSignInPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileSignInPage.TextChanged
        Me.errProvider.SetError(Me.cmbMobileSignInPage, "")
    End Sub
    Private Sub cmbMobileSignOutPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileSignOutPage.TextChanged
        Me.errProvider.SetError(Me.cmbMobileSignOutPage, "")
    End Sub

    ''' <summary>
    ''' Validation runs in two stages before anything is saved: empty values, then clashing pairs.
    ''' Each stage that fails switches to the tab at fault, shows a message, and sets DialogResult
    ''' to None so the dialog stays open for correction.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim message As String = ""
        Dim allowProceed As Boolean = True
        Dim missingInput As Boolean = False

        ' Pre-flight checks
        Dim selectedPage = 1
        ' A combo with no items is never flagged, because the checks require Items.Count > 0 as
        ' well as empty text.
        If cmbStartPage.Items.Count > 0 AndAlso cmbStartPage.Text = "" Then
            Dim startPage As String
            
            'Error message changed since the start page would not be empty initially.
            'This would happen when InitializeControls in this file could not find any
            'items when searching for "Presentation Layer (Pages)\Shared\*.aspx". This
            'Happens when the folder has been deleted or renamed and there are no other
            'Pages in the Presentation Layer (Pages) folder.
            startPage = GalvaVik.Designer.ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Large)
            ' An empty start page is only flagged when a start page is already stored. If
            ' GetStartPage returns Nothing, an empty large start page passes this stage.
            If Not IsNothing(startPage) Then
                errProvider.SetError(Me.cmbStartPage, "Please enter a value.")
                missingInput = True
                selectedPage = 0
            End If
        End If
        If cmbErrorPage.Items.Count > 0 AndAlso cmbErrorPage.Text = "" Then
            errProvider.SetError(Me.cmbErrorPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0
        End If
        If cmbForbiddenPage.Items.Count > 0 AndAlso cmbForbiddenPage.Text = "" Then
            errProvider.SetError(Me.cmbForbiddenPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0
        End If
        ' The sign-in family checks also require Enabled, so when no user table exists these
        ' combos are never reported as missing.
        If cmbSignInPage.Items.Count > 0 AndAlso cmbSignInPage.Enabled AndAlso cmbSignInPage.Text = "" Then
            errProvider.SetError(Me.cmbSignInPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0
        End If
        If cmbForgotUserPage.Items.Count > 0 AndAlso cmbForgotUserPage.Enabled AndAlso cmbForgotUserPage.Text = "" Then
            errProvider.SetError(Me.cmbForgotUserPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0
        End If
        If cmbSendUserInfoPage.Items.Count > 0 AndAlso cmbSendUserInfoPage.Enabled AndAlso cmbSendUserInfoPage.Text = "" Then
            errProvider.SetError(Me.cmbSendUserInfoPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0
        End If
        If cmbSignOutPage.Items.Count > 0 AndAlso cmbSignOutPage.Enabled AndAlso cmbSignOutPage.Text = "" Then
            errProvider.SetError(Me.cmbSignOutPage, "Please enter a value.")
            missingInput = True
            selectedPage = 0

        End If


        ' Mobile values are only required when the small tab was kept (Visible) and is licensed
        ' (Enabled).
        If tabSmall.Visible AndAlso tabSmall.Enabled Then
            If cmbMobileStartPage.Items.Count > 0 AndAlso cmbMobileStartPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileStartPage, "Please enter a value.")
                missingInput = True
                selectedPage = 1

            End If
            If cmbMobileErrorPage.Items.Count > 0 AndAlso cmbMobileErrorPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileErrorPage, "Please enter a value.")
                missingInput = True
                selectedPage = 1
            End If
            If cmbMobileForbiddenPage.Items.Count > 0 AndAlso cmbMobileForbiddenPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileForbiddenPage, "Please enter a value.")
                missingInput = True
                selectedPage = 1
            End If
            If cmbMobileSignInPage.Items.Count > 0 AndAlso cmbMobileSignInPage.Enabled AndAlso cmbMobileSignInPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileSignInPage, "Please enter a value.")

                missingInput = True
                selectedPage = 1

            End If
            If cmbMobileForgotUserPage.Items.Count > 0 AndAlso cmbMobileForgotUserPage.Enabled AndAlso cmbMobileForgotUserPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileForgotUserPage, "Please enter a value.")
                missingInput = True
                selectedPage = 1

            End If
            If cmbMobileSignOutPage.Items.Count > 0 AndAlso cmbMobileSignOutPage.Enabled AndAlso cmbMobileSignOutPage.Text = "" Then
                errProvider.SetError(Me.cmbMobileSignOutPage, "Please enter a value.")
                missingInput = True
                selectedPage = 1

            End If
        End If

        ' All empty combos have been marked by now, so the user sees every missing value at once
        ' rather than one per click.
        If missingInput = True Then
            tabctrl.SelectedIndex = selectedPage
            MessageBox.Show("Please select values for all pages.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

    
        ' Ensure that the start and signin page are not the same
        If ApplicationFunctions.IsUserTablePresent Then

            ' These four checks form an ElseIf chain, so only the first clash found is reported.
            ' They run only when a user table exists, and each needs both combos to hold items.
            If allowProceed AndAlso cmbSignInPage.Items.Count > 0 AndAlso cmbStartPage.Items.Count > 0 AndAlso _
            cmbSignInPage.Text = cmbStartPage.Text Then
                allowProceed = False
                message = "Your Start and Sign In pages cannot be the same page.  Please change either your Start page or your Sign In page."
                selectedPage = 0

            ElseIf allowProceed AndAlso cmbSignInPage.Items.Count > 0 AndAlso cmbSignOutPage.Items.Count > 0 AndAlso _
                cmbSignInPage.Text = cmbSignOutPage.Text Then
                allowProceed = False
                message = "Your Sign Out and Sign In pages cannot be the same page.  Please change either your Sign In page or your Sign Out page."
                selectedPage = 0

            ElseIf allowProceed AndAlso cmbMobileSignInPage.Items.Count > 0 AndAlso cmbMobileStartPage.Items.Count > 0 AndAlso _
            cmbMobileSignInPage.Text = cmbMobileStartPage.Text Then
                allowProceed = False
                message = "Your Start and Sign In pages cannot be the same page.  Please change either your Start page or your Sign In page."
                selectedPage = 1

            ElseIf allowProceed AndAlso cmbMobileSignInPage.Items.Count > 0 AndAlso cmbMobileSignOutPage.Items.Count > 0 AndAlso _
                cmbMobileSignInPage.Text = cmbMobileSignOutPage.Text Then
                allowProceed = False
                message = "Your Sign Out and Sign In pages cannot be the same page.  Please change either your Sign In page or your Sign Out page."
                selectedPage = 1

            End If
        End If 'Check UserTablePresent

        If allowProceed Then
            ' From here the checks are independent If blocks, each overwriting message and
            ' selectedPage. When several fail, the last one wins: a large forbidden/start clash
            ' plus a mobile error/start clash shows the mobile error message on tab 1.
            If cmbForbiddenPage.Text = cmbStartPage.Text OrElse _
                cmbForbiddenPage.Text = cmbSignInPage.Text OrElse _
                cmbForbiddenPage.Text = cmbSignOutPage.Text Then
                allowProceed = False
                message = "Your Forbidden page cannot be the same page as your Sign In, Sign Out or Start pages.  Please change your Forbidden page."
                selectedPage = 0
            End If

            If cmbErrorPage.Text = cmbStartPage.Text OrElse _
                cmbErrorPage.Text = cmbSignInPage.Text OrElse _
                cmbErrorPage.Text = cmbSignOutPage.Text Then
                allowProceed = False
                message = "Your Error page cannot be the same page as your Sign In, Sign Out or Start pages.  Please change your Error page."
                selectedPage = 0
            End If

            ' Mobile clashes are checked only when the small tab was kept, matching the condition
            ' used when saving below.
            If tabSmall.Visible Then
            If cmbMobileForbiddenPage.Text = cmbMobileStartPage.Text OrElse _
                cmbMobileForbiddenPage.Text = cmbMobileSignInPage.Text OrElse _
                cmbMobileForbiddenPage.Text = cmbMobileSignOutPage.Text Then
                allowProceed = False
                message = "Your Forbidden page cannot be the same page as your Sign In, Sign Out or Start pages.  Please change your Forbidden page."
                selectedPage = 1
            End If

            If cmbMobileErrorPage.Text = cmbMobileStartPage.Text OrElse _
                cmbMobileErrorPage.Text = cmbMobileSignInPage.Text OrElse _
                cmbMobileErrorPage.Text = cmbMobileSignOutPage.Text Then
                allowProceed = False
                message = "Your Error page cannot be the same page as your Sign In, Sign Out or Start pages.  Please change your Error page."
                selectedPage = 1
            End If
            End If
        End If

        ' Every branch that clears allowProceed also sets a message, so testing the message covers
        ' all failures.
        If message <> "" Then
            tabctrl.SelectedIndex = selectedPage
            MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        Try
            If message = "" Then

                ' Save the new pages

                ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Large, cmbStartPage.Text)
                ' The setters run in sequence inside the Try. An exception from any of them skips
                ' the remaining ones, and the values already written are not undone here.
                ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Large, cmbErrorPage.Text)
                ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Large, cmbForbiddenPage.Text)
                ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Large, cmbSignInPage.Text)
                ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Large, cmbForgotUserPage.Text)
                ApplicationFunctions.SetSendUserInfoPage(Constants.DeviceSizeEnum.Large, cmbSendUserInfoPage.Text)
                ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Large, cmbSignOutPage.Text)
                ' Mobile values are written whenever the small tab is visible, using the same
                ' setters with the Small device size.
                If Me.tabSmall.Visible Then
                    ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Small, cmbMobileStartPage.Text)
                    ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Small, cmbMobileErrorPage.Text)
                    ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Small, cmbMobileForbiddenPage.Text)
                    ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Small, cmbMobileSignInPage.Text)
                    ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Small, cmbMobileForgotUserPage.Text)
                    ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Small, cmbMobileSignOutPage.Text)
                End If

                ' After saving, the tree's start-page node is updated and an entity change for the
                ' start page is raised with the large start page text, so other views can react.
                MainForm.Instance.objTreeView.UpdateStartPageNode()

                TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.StartPage, EntityChangeEventArgs.EntityAction.Changed, cmbStartPage.Text, False)
            End If
        Catch ex As Exception
            ' On failure the dialog stays open with the user's choices intact, so Save can be
            ' tried again.
            MessageBox.Show("Error saving changes: " + ex.Message, "Unable to Save Changes", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = Windows.Forms.DialogResult.None
        Finally
            ' Runs after both a successful and a failed save, but only once validation has passed,
            ' because the earlier returns leave before the Try.
            MainForm.Instance.RefreshCodeEditor(False)
        End Try

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Opens the help topic registered under this key, with this dialog as owner.
        HelpMenuHandler.ShowHelp(Me, "ConfigureStartPage")
    End Sub

    Private Sub ConfigureStartPageDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Pairs with Load: DialogIsOpen is reset, and the closing form is passed to the shared
        ' size/location helper.
        Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            ' Plain F1, with no modifier keys, reuses the Help button's handler through
            ' PerformClick.
            btnHelp.PerformClick()
        End If
    End Sub

    Private Sub ConfigureStartPageDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs before the first Activated, so the flag is set and the form is given to the
        ' size/location helper before InitializeControls fills the combos.
        Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

End Class
End Namespace
