Imports BaseClasses
Imports BaseClasses.Utils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.ImlParser


Namespace DesignerUI
  Partial Friend Class LayoutPanel
    Inherits TagBinderControlBase

    ''' <summary>
    ''' Filled by ValidateLayoutFile just before it returns False, and shown by the browse handler.
    ''' </summary>
    Private _validationMessageList As String

    Private Const ERRMSG_HEADER As String = "The specified layout is not valid:"
    ''' <summary>
    ''' Each error item starts on its own line with a dash, e.g. the header, then CRLF, then "-
    ''' Control file names must end in ".ascx"".
    ''' </summary>
    Private Const ITEM_PREFIX As String = vbCrLf & _
                                  "-"

    Friend Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

    End Sub

#Region "Control Initialization"

    Private Sub LayoutPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load

      ' In design mode the control is only drawn; member setup and the binder reads below run only
      ' at run time.
      If Me.Site Is Nothing OrElse Me.Site.DesignMode = False Then
        InitializePrivateMembers()

        Dim layout As String = _currentBindingControl.GetAttribute("Layout")
        Dim layoutFileNameFromPath As String
        If _currentBindingControl.Node.FileParam IsNot Nothing Then
          layoutFileNameFromPath = _currentBindingControl.Node.FileParam.Replace("/", "\")
        Else
          layoutFileNameFromPath = Nothing
        End If

        ' An existing Layout attribute wins. Otherwise FileParam, with its slashes turned into
        ' backslashes, becomes the layout and is written back at once. With no FileParam the label
        ' is emptied and that empty text is stored.
        If layout IsNot Nothing Then
          lblLayoutFileName.Text = layout
        Else
          lblLayoutFileName.Text = layoutFileNameFromPath
          _currentBindingControl.SetAttribute("Layout", lblLayoutFileName.Text)
        End If

      End If
    End Sub

    Protected Overrides Sub InitializePrivateMembers()
      ' First, we look to see if we are bound to a control in a tabpage.
      'If the parent is a panel,then the control is in a tabpage.
      ' The name of the TagBinder changes when it is in a tab page
      Dim binder As TagBinderBase
      ' Inside a tab page a Panel sits between this control and the binder, so the binder is the
      ' grandparent. If that parent is not a TagBinderBase, CType throws.
      If TypeOf Me.Parent Is Panel Then
        binder = CType(Me.Parent.Parent, TagBinderBase)
      Else
        binder = CType(Me.Parent, TagBinderBase)
      End If

      _binder = binder.Binder
      _componentDef = binder.ComponentDef
      _currentCompositor = binder.CurrentCompositor
      _currentCompositorName = binder.CurrentCompositorName
      _currentBindingControl = binder
    End Sub

    Private Sub btnBrowseForFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles btnBrowseForFiles.Click

      'Set the file browser's initial directory to the application directory
      fileLayoutFileSelector.InitialDirectory = SharedUtils.GetApplicationDirectory()
      'Set the file filter
      fileLayoutFileSelector.Filter = "ASCX files (*.ascx)|*.ascx"
      fileLayoutFileSelector.FilterIndex = 0
      fileLayoutFileSelector.Title = "Select a control file:"

      ' Create variables for the file browser operations
      Dim validLayoutFileSelected As Boolean = False
      Dim browserResult As DialogResult = DialogResult.None
      ' The dialog reopens after each invalid choice and stops only on Cancel or a valid file.
      While browserResult <> DialogResult.Cancel AndAlso validLayoutFileSelected = False
        browserResult = fileLayoutFileSelector.ShowDialog()
        If browserResult <> DialogResult.Cancel Then
          validLayoutFileSelected = ValidateLayoutFile(fileLayoutFileSelector.FileName)
          If validLayoutFileSelected Then
            ' Conversion happens only after validation, which works on the full path.
            Dim convertedLayout As String = BinderUIUtils.ConvertFullPathToLayoutRelativePath(fileLayoutFileSelector.FileName)
            ' The licence checks look at the relative path, so "EmailHeader" or "PrintHeader"
            ' anywhere in a folder or file name counts, in any letter case. Email is tested first,
            ' so a path holding both names needs only the EmailableHeader feature.
            If convertedLayout.IndexOf("EmailHeader", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
              If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.EmailableHeader) Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.EmailableHeader)
                ' A missing licence leaves the dialog loop at once and does not touch the label,
                ' so the previous layout stays selected.
                Exit Sub
              End If
            ElseIf convertedLayout.IndexOf("PrintHeader", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
              If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.PrintableHeader) Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.PrintableHeader)
                Exit Sub
              End If
            End If

            lblLayoutFileName.Text = convertedLayout
          Else
            MessageBox.Show(_validationMessageList, _
                    "Invalid layout file:", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button1)
          End If
        End If
      End While
    End Sub

    ''' <summary>
    ''' Writes the label text as it stands; if Browse never succeeded, this is the value set in
    ''' Load.
    ''' </summary>
    Friend Overrides Sub SaveBindings()
      ' Save the layout file name as relative to the application path
      _currentBindingControl.SetAttribute("Layout", lblLayoutFileName.Text)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and return at the first failure, so _validationMessageList holds
    ''' the header and exactly one item. The extension is checked before existence, so a missing
    ''' file with the wrong extension is reported as the wrong type.
    ''' </summary>
    Private Function ValidateLayoutFile(ByVal layoutFileName As String) As Boolean
      Dim strApplicationPath As String
      Dim strControlLayoutFileName As String
      Dim bIsValidFile As Boolean = True
      Dim fiLayoutFile As System.IO.FileInfo
      Dim strErrors As String = Nothing

      fiLayoutFile = New System.IO.FileInfo(layoutFileName)
      ' Make sure file extension is ".ascx"
      If StringUtils.InvariantLCase(fiLayoutFile.Extension) <> StringUtils.InvariantLCase(".ascx") Then
        strErrors = strErrors + FormatErrorMessage("Control file names must end in "".ascx""")
        _validationMessageList = ERRMSG_HEADER + strErrors
        Return False
      End If

      strControlLayoutFileName = SharedUtils.GetApplicationPath("", GetAppSourceRelativeFileName(_currentBindingControl.ComponentDef.GetSelfAttribute("Layout", Nothing)), "")
      ' Full paths are compared ignoring case, so picking the control's own layout file is
      ' refused.
      If StringUtils.InvariantLCase(layoutFileName) = StringUtils.InvariantLCase(strControlLayoutFileName) Then
        strErrors = strErrors + FormatErrorMessage("Control files cannot include ""file="" references to themselves.")
        _validationMessageList = ERRMSG_HEADER + strErrors
        Return False
      End If

      If fiLayoutFile.Exists = False Then
        strErrors = strErrors + FormatErrorMessage("Control file '" + layoutFileName + "' not found")
        _validationMessageList = ERRMSG_HEADER + strErrors
        Return False
      End If

      ' Make sure the control file to be added to the compositor is part of the current application
      ' by checking that the fully qualified path names matches the start of the current app's base directory

      strApplicationPath = SharedUtils.GetApplicationDirectory()
      Dim strApplicationPathWithSeparator As String = strApplicationPath
      If Not strApplicationPathWithSeparator.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
        strApplicationPathWithSeparator = strApplicationPathWithSeparator & System.IO.Path.DirectorySeparatorChar.ToString()
      End If
      ' The lowercased full path must begin with the lowercased application directory and its separator.
      If StringUtils.InvariantLCase(fiLayoutFile.FullName).StartsWith(StringUtils.InvariantLCase(strApplicationPathWithSeparator)) = False Then
        strErrors = strErrors + FormatErrorMessage("The selected control file, " + fiLayoutFile.FullName + ", is not usable because it resides outside of the current application's directory,""" + strApplicationPath + "\""")
        _validationMessageList = ERRMSG_HEADER + strErrors
        Return False
      End If

      If bIsValidFile = True Then
        Return True
      Else
        _validationMessageList = ERRMSG_HEADER + strErrors
        Return False
      End If

    End Function

    Private Function FormatErrorMessage(ByVal errorText As String) As String
      Return ITEM_PREFIX & " " & errorText
    End Function

    ''' <summary>
    ''' Depth-first search for a markup element whose tag equals tagType ignoring case and whose
    ''' NAME attribute equals tagName exactly. Element types are matched exactly, so subclasses of
    ''' these types are neither matched nor searched.
    ''' </summary>
    Friend Shared Function ExistsInLayout(ByVal elt As ImlParser.LanrodexElement, ByVal tagType As String, ByVal tagName As String) As Boolean
      Dim elementType As String = elt.GetType().ToString()

      If elementType = GetType(ImlParser.LanrodexRootElement).ToString() Then
        Dim layoutFileName As LanrodexRootElement = CType(elt, ImlParser.LanrodexRootElement)
        Dim topLevelElements As IList = layoutFileName.GetTopLevelElements()

        For Each topLevelElement As ImlParser.LanrodexElement In topLevelElements
          ' if the root layout has top-level elements, then recurse down the tree to find a match
          If topLevelElement.GetType() Is GetType(ImlParser.LanrodexMarkupElement) Then
            ' Check whether the top level element matches what we are looking for.
            If StringUtils.InvariantUCase(CType(topLevelElement, ImlParser.LanrodexMarkupElement).GetTag()) = StringUtils.InvariantUCase(tagType) AndAlso _
                CType(topLevelElement, ImlParser.LanrodexMarkupElement).GetAttributes().Item("NAME") = tagName Then
              Return True
            End If
            ' We did not get a match at the top level, so we'll have to search the children.
            Dim topLevelElementImmediateChildren As ArrayList = CType(CType(topLevelElement, ImlParser.LanrodexMarkupElement).GetImmediateChildren(), ArrayList)
            For Each currentElement As ImlParser.LanrodexElement In topLevelElementImmediateChildren
              If currentElement.GetType() Is GetType(ImlParser.LanrodexMarkupElement) Then
                Dim result As Boolean = LayoutPanel.ExistsInLayout(currentElement, tagType, tagName)
                If result Then
                  Return True
                End If
              End If
            Next
          End If
        Next
        Return False
      ElseIf elementType = GetType(ImlParser.LanrodexMarkupElement).ToString() Then
        If CType(elt, ImlParser.LanrodexMarkupElement).GetTag().ToUpper() = tagType.ToUpper() AndAlso CType(elt, ImlParser.LanrodexMarkupElement).GetAttributes().Item("NAME") = tagName Then

          Return True
        End If
        ' With no match among the children the function reaches its end without a Return, which in
        ' VB yields False.
        Dim elementImmediateChildren As ArrayList = CType(CType(elt, ImlParser.LanrodexMarkupElement).GetImmediateChildren(), ArrayList)
        For Each currentElement As ImlParser.LanrodexElement In elementImmediateChildren
          If currentElement.GetType() Is GetType(ImlParser.LanrodexMarkupElement) Then
            Dim result As Boolean = LayoutPanel.ExistsInLayout(currentElement, tagType, tagName)
            If result Then
              Return True
            End If
          End If
        Next
      Else
        Return False
      End If

    End Function


    Protected Function GetAppSourceRelativeFileName(ByVal fileName As String) As String
      ' The file names stored in the app and map files are written with forward slashes.
      ' In the Control Manager, we are using the GetApplicationPath to get the full 
      ' file name which returns it with backslashes.  This does a string compare between
      ' the two file separators so this works no matter which side the filename starts with.
      ' This is done so the wizard is the same code under VB and C# so we can only deal with
      ' one type of separator.
      Dim appPath As String = GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", "")
      ' The passed in fileName is case senstive, so convert both to lowercase to be sure
      ' they load properly on case sensitive file systems (Unix/Mac).
      If fileName.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(appPath.ToLower(System.Globalization.CultureInfo.InvariantCulture)) = 0 Then
        ' The extra 1 skips the separator after the application path, e.g. "C:\App" and
        ' "C:\App\Shared\Top.ascx" give "Shared\Top.ascx".
        Return fileName.Substring(GalvaVik.Designer.SharedUtils.GetApplicationPath("", "", "").Length + 1)
      Else
        ' If we can't find the app's physical path, then check to see if they specified
        ' a filename with or without any forward or backward slashes.  If the filename has
        ' no slashes at all, then we know that the file was just entered without and "..\"
        ' or "../" on the front of it, so we know that the GenerateDirectory can be
        ' added to make the name relative, since all file references begin in the control's
        ' generation directory.  Filenames with only a backslash or forward slash are a 
        ' problem though because it is complicated to check for a combination with the
        ' GenerateDirectory to remove the common base then.
        If fileName.IndexOf("\") < 0 And fileName.IndexOf("/") < 0 Then
          ' A bare name is placed under GenerateDirectory, e.g. "Top.ascx" with "Shared" gives
          ' "Shared\Top.ascx".
          Dim genDirectory As String = _currentBindingControl.ComponentDef.GetSelfAttribute("GenerateDirectory", Nothing)
          Return genDirectory + "\" + fileName
        Else
          ' If this is a partial path name which begins with a slash, then we must
          ' return it as is, so it will be caught by the validation test, preventing
          ' the ascx file from saving.  CheckSelfExistance prevents a user from pressing
          ' Next with a partial path selected, which may not exist exactly as entered.
          ' This is safer than Assuming a partial path with a base name that matches
          ' the GenerateDirectory which may be something else.  For users manually editing
          ' the Application file, if this occurs the physical app path will not be found
          ' which is an invalid unsaveable setup.  For a name that begins with "..\", 
          '".\", "\", or "/", which do not match the physical path, the user is asking
          ' for something to occur that is not correct.  Let them correct the path name so
          ' we don't guess wrong at their intentions.  The above is exactly why we need
          ' to change the name to use all the same separator character, so we don't
          ' have to include the special cases of "backslash begins;" or "forward slash
          ' begins" to make logic like this write the same for C# and for VB.
          If fileName.StartsWith("../") Then
            ' Only a leading "../" is rewritten to backslashes; any other name with a separator
            ' comes back unchanged.
            Return fileName.Replace("/", "\")
          Else
            Return fileName
          End If
        End If
      End If
    End Function


#End Region

  End Class
End Namespace
