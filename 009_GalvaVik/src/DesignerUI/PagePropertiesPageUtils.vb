' Shared helpers for the designer's project tree and page preview. They decide whether a tree
' node's file may be edited, map node types to icon file names and type labels, and test whether a
' URL is the target page of any quick-selector field in a component definition. They also load or
' build a component definition from a layout path, and rewrite preview HTML by swapping ASP.NET
' tags for plain HTML and cutting out marked blocks. State lives in Shared fields that every
' caller shares: preview paths, content and flags, an abort flag that HandleException raises on
' out-of-memory, and a cached table and column schema that HandleEntityChange clears. FormatColumn
' reads the cached column schema, so a caller must set it before calling.
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Data.OleDb
Imports System.Text
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.ComponentModel

Namespace DesignerUI

    ''' <summary>
    ''' Every member is Shared, so all previews running in the process read and change the same
    ''' field values rather than values of their own.
    ''' </summary>
    Friend Class PagePropertiesPageUtils
        ''' <summary>
        ''' Added to preview elements so the mouse cursor follows the window's LANRODEXMouseCursor
        ''' setting.
        ''' </summary>
        Friend Const _sayItToTheHand As String = " onmouseover=""this.style.cursor=window.LANRODEXMouseCursor;return false;"" "
        Private Const _sayItToTheHand2 As String = ""
        ''' <summary>
        ''' The attribute text is padded with spaces on both sides so it can be concatenated
        ''' straight into a tag; unselectable="on" keeps the element from being selected in the
        ''' preview.
        ''' </summary>
        Friend Const Unselectable As String = " unselectable=""on"" "
        ''' <summary>
        ''' A padded inline style attribute that sets the line height to 140%, ready to be
        ''' concatenated into a tag.
        ''' </summary>
        Private Const HeightAdjust As String = " style=""line-height:140%;"" "
        Friend Const PreventClicking As String = ""
        ' You can use a different prefix here to help with debugging.
        Private Const _prefix As String = ""
        ''' <summary>
        ''' Opening and closing markup that shows a message in red, the same wrapping that
        ''' HandleException builds for preview errors.
        ''' </summary>
        Private Const exceptionPrefix As String = "<font color=""red"">"
        Private Const exceptionSuffix As String = "</font>"
        ''' <summary>
        ''' Sentinel fragments holding literal code text: a formatting call, two current-date
        ''' expressions, a query-string access, the close of a constant expression and the start of
        ''' a user-ID call.
        ''' </summary>
        Private Const initValueFormatFunctionSentinel As String = "BaseClasses.Utils.MiscUtils.FormatFvcValue"
        Private Const initValueDateSentinel As String = "DateTime.Now.ToShortDateString()"
        Private Const initValueDateTimeSentinel As String = "DateTime.Now.ToString()"
        Private Const initValueQueryStringSentinel As String = "Request.QueryString"
        Private Const initValueConstantSentinel As String = """) %>"
        Private Const initValueLoggedInUserSentinel As String = "SystemUtils.GetUserID("

        '************PREVIEW ROUTINES USED BY ALL PAGETYPE PREVIEWS************

        Private Shared _previewFileRecursionLevel As Integer = 0

        ''' <summary>
        ''' Shared preview paths and URLs, all starting as empty strings and shared by every caller
        ''' of this class.
        ''' </summary>
        Friend Shared _currentHTMLPath As String = ""
        Friend Shared _currentURL As String = ""
        Friend Shared _redirectURL As String = ""
        ''' <summary>
        ''' Menu highlighting starts switched on, with no menu name chosen yet.
        ''' </summary>
        Friend Shared _highlightMenu As Boolean = True

        Friend Shared _highlightedMenuName As String = ""

        ''' <summary>
        ''' Tests whether the path names one of five base files by searching for a backslash, the
        ''' base name and a dot, so any extension matches. For example
        ''' "C:\App\App_Code\BaseApplicationPage.vb" gives True, while "MyBaseApplicationPage.vb"
        ''' gives False because the backslash must come right before the name. A path that uses
        ''' forward slashes never matches.
        ''' </summary>
        Friend Shared Function IsCustomizableBasePage(ByVal filePath As String) As Boolean
            ' Both the path and each search string are upper-cased, which makes the test ignore
            ' case.
            filePath = StringUtils.InvariantUCase(filePath)

            ' Is this one of the Base files that can be customized?
            If filePath.IndexOf(StringUtils.InvariantUCase("\BaseApplicationPage.")) >= 0 _
            OrElse filePath.IndexOf(StringUtils.InvariantUCase("\BaseApplicationRecordControl.")) >= 0 _
            OrElse filePath.IndexOf(StringUtils.InvariantUCase("\BaseApplicationTableControl.")) >= 0 _
            OrElse filePath.IndexOf(StringUtils.InvariantUCase("\BaseApplicationUserControl.")) >= 0 _
            OrElse filePath.IndexOf(StringUtils.InvariantUCase("\WebApiConfig.")) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Reduces the URL to its last two segments, then walks the definition's compositors
        ''' looking for QuickSelector fields. For each one it resolves a redirect target, normalises
        ''' both strings in the same way, and returns True on the first match. An empty or "blank"
        ''' URL, a missing definition, no match, or any exception along the way gives False.
        ''' </summary>
        Friend Shared Function IsThisPageQuickSelector(ByVal isQSURL As String, ByVal CDF As GalvaVik.Designer.Cdf.ComponentDefinition) As Boolean
            ' "blank" is compared without regard to case, so "Blank" and "BLANK" are also treated
            ' as no page.
            If (String.IsNullOrEmpty(isQSURL)) OrElse (String.Equals(isQSURL, "blank", StringComparison.InvariantCultureIgnoreCase)) Then
                Return False
            End If

            If (CDF Is Nothing) Then
                Return False
            End If

            ' Backslashes become slashes so that Windows paths and URLs split on the same
            ' separator.
            isQSURL = isQSURL.Replace("\", "/")

            Dim urlParts As String() = isQSURL.Split("/"c)
            ' A URL with no separator splits into one part, which leaves no folder segment to
            ' compare, so it is rejected.
            If (urlParts Is Nothing) OrElse (urlParts.Length < 2) Then
                Return False
            End If
            ' Keeps only the folder and file name, e.g. "..\Orders\ShowOrdersTable.aspx" becomes
            ' "Orders/ShowOrdersTable.aspx" after the earlier replace.
            isQSURL = urlParts(urlParts.Length - 2) + "/" + urlParts(urlParts.Length - 1)

            isQSURL = isQSURL.ToLower(System.Globalization.CultureInfo.InvariantCulture)

            ' Leading dots remain only when the folder segment itself is dots: "../Page.aspx"
            ' splits into ".." and "Page.aspx", rejoins as "../Page.aspx", and is stripped here to
            ' "/Page.aspx".
            While isQSURL.StartsWith(".")
                isQSURL = isQSURL.Substring(1)
            End While

            ' Declared as Object, so the String methods called on it below are resolved late bound
            ' at run time; it always holds a string.
            Dim targetPageURL As Object

            targetPageURL = isQSURL

            Try

                ' Compositors are checked in order, and the first quick-selector field whose
                ' target matches ends the search.
                For Each ca As Designer.Cdf.ComponentAttributeGroup In CDF.GetCompositors("")
                    If ca.GetAttributes() IsNot Nothing AndAlso ca.GetAttributes().Count > 0 Then

                        If ca.IsAttributePresent("FieldDisplayStyle") Then

                            Dim displayStyle As String = ca.GetAttribute("FieldDisplayStyle", Nothing)

                            ' The display style must equal "QuickSelector" exactly, case included.
                            If (Not String.IsNullOrEmpty(displayStyle)) AndAlso displayStyle = "QuickSelector" Then

                                Dim redirectURL As String = ""

                                ' An explicit redirect is read only when RedirectURL appears in
                                ' the compositor's passthrough list; otherwise the target comes
                                ' from the schema below.
                                If ca.PassthroughList IsNot Nothing AndAlso ca.PassthroughList.Contains("RedirectURL") Then
                                    redirectURL = ca.GetPropertyString("RedirectUrl", True, "")
                                End If

                                If String.IsNullOrEmpty(redirectURL) Then
                                    ' Fallback: the table linked to the compositor supplies its
                                    ' quick-selector path.
                                    Dim tdefs As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(ca.TableName)

                                    If Not tdefs Is Nothing Then
                                        Dim col As SchemaManagement.ColumnDefinition = tdefs.GetColumnByAnyName(ca.FieldName)

                                        If Not col Is Nothing Then
                                            ' When the field has at least one explicit foreign key
                                            ' in use, the referenced table's definition is used
                                            ' instead, so the selector targets the page of the
                                            ' table the key points to.
                                            If col.GetInUsedFKs(SchemaManagement.Common.SchemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                                                tdefs = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
                                            End If

                                            ' The chosen table's QSPath becomes the candidate
                                            ' target for this compositor.
                                            redirectURL = tdefs.QSPath
                                        End If
                                    End If
                                End If

                                ' A quick-selector field with no resolvable target cannot match,
                                ' and the search moves on to the next compositor.
                                If String.IsNullOrEmpty(redirectURL) Then
                                    Continue For
                                End If

                                ' The target is normalised like the page URL: lower-cased, leading
                                ' dots removed, backslashes turned into slashes.
                                redirectURL = redirectURL.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                                While redirectURL.StartsWith(".")
                                    redirectURL = redirectURL.Substring(1)
                                End While

                                redirectURL = redirectURL.Replace("\", "/")

                                ' A search starting at index 1 ignores a single leading slash.
                                ' "/Orders.aspx" has no further slash and is treated as a bare
                                ' file name, while "../Orders/Show.aspx" becomes
                                ' "/Orders/Show.aspx", has a slash at index 7, and takes the
                                ' two-segment branch.
                                If redirectURL.IndexOf("/", 1) < 0 Then
                                    ' only one "/" in redirectURL; get the file name from string that begins after last "/" in string!

                                    If redirectURL.StartsWith("/") Then
                                        redirectURL = redirectURL.Substring(1)
                                    End If

                                    ' When the target is only a file name, the page URL is cut
                                    ' down to its file name as well, so both are compared at the
                                    ' same depth.
                                    If targetPageURL.IndexOf("/") >= 0 Then
                                        targetPageURL = targetPageURL.Substring(targetPageURL.LastIndexOf("/") + 1)
                                    End If

                                Else

                                    ' A folder-qualified target is cut to its last two segments,
                                    ' matching the form of the page URL.
                                    urlParts = redirectURL.Split("/"c)

                                    If (urlParts IsNot Nothing) AndAlso (urlParts.Length >= 2) Then
                                        redirectURL = urlParts(urlParts.Length - 2) + "/" + urlParts(urlParts.Length - 1)
                                    Else
                                        Continue For
                                    End If

                                End If

                                ' Both strings get a leading slash, so "Orders/Show.aspx" and
                                ' "/Orders/Show.aspx" compare equal.
                                If Not redirectURL.StartsWith("/") Then
                                    redirectURL = "/" + redirectURL
                                End If

                                If Not targetPageURL.StartsWith("/") Then
                                    targetPageURL = "/" & targetPageURL
                                End If

                                ' The comparison ignores case, even though both strings were
                                ' already lower-cased.
                                If String.Equals(redirectURL, targetPageURL, StringComparison.InvariantCultureIgnoreCase) Then

                                    ' found the match.
                                    Return True
                                Else

                                    ' URL strings don't match exactly.

                                    If targetPageURL.StartsWith("/") Then
                                        ' Second try: the URL-encoded target, which keeps its
                                        ' leading slash, is compared against the page URL with its
                                        ' leading slash removed.
                                        targetPageURL = targetPageURL.Substring(1)
                                    End If

                                    If String.Equals(CommonUtils.encodeURL(redirectURL), targetPageURL, StringComparison.InvariantCultureIgnoreCase) Then
                                        Return True
                                    End If

                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Failures in schema lookup or string handling count as "not a quick selector"
                ' rather than reaching the caller.
                Return False
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Starts from read-only and lets each node type grant editing. Node types not listed, and
        ''' a Nothing node, stay read-only. After the type checks, any file that
        ''' ApplicationFunctions reports as an interface file is forced back to read-only, whatever
        ''' the earlier result was.
        ''' </summary>
        Friend Shared Function IsEditAllowedOnFile(ByVal treeNode As DesignerTreeNode) As Boolean
            Dim result As Boolean = False

            If Not (IsNothing(treeNode)) Then
                Select Case treeNode.NodeType
                    Case DesignerTreeNode.TreeNodeType.Ascx
                        ' Pages and components are editable only when no CBFFile is attached to
                        ' the node.
                        If (IsNothing(treeNode.CBFFile)) Then
                            result = True
                        Else
                            result = False
                        End If
                    Case DesignerTreeNode.TreeNodeType.Aspx
                        If (IsNothing(treeNode.CBFFile)) Then
                            result = True
                        Else
                            result = False
                        End If

                    Case DesignerTreeNode.TreeNodeType.Html
                        result = True

                    Case DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.CSharpClass
                        ' The node's Tag holds the file's absolute path and is converted to String
                        ' here.
                        Dim absoluteFilePath As String = treeNode.Tag

                        ' We want to allow users to edit the page class derivation file only
                        ' when it exists inside the actual code directory, and NOT when it exists inside the
                        ' Data Access Layer/PageName directory.
                        Dim fileNameWithoutExt As String = System.IO.Path.GetFileNameWithoutExtension(absoluteFilePath)
                        ' Finds the first place the file's own base name appears in its path,
                        ' which Remove uses below to drop a prefix of the base-control class
                        ' name's length. With a prefix P, a file PX.vb stays read-only when X.vb
                        ' exists at the same path.
                        Dim indexOf As Integer = StringUtils.InvariantUCase(absoluteFilePath).IndexOf(StringUtils.InvariantUCase(fileNameWithoutExt))
                        If indexOf >= 0 Then

                            ' A file with the BaseClassName stays readonly when the same file, without the
                            ' BaseClassName, exists inside the code directory.
                            If Not StringUtils.InvariantUCase(fileNameWithoutExt).StartsWith(StringUtils.InvariantUCase(NamingPolicy.GetBaseControlClassName(""))) _
                               OrElse Not IO.File.Exists(absoluteFilePath.Remove(indexOf, NamingPolicy.GetBaseControlClassName("").Length)) Then

                                ' make sure that code files from Data Access Layer with name like "PageNameDefinition"
                                ' are readonly.
                                If (Not absoluteFilePath.Contains("Data Access Layer\" + fileNameWithoutExt)) OrElse Not fileNameWithoutExt.EndsWith("Definition") Then
                                    ' A file in "Data Access Layer\" whose name ends in
                                    ' "Definition" stays read-only, e.g. "...\Data Access
                                    ' Layer\OrdersDefinition.vb", while any other name that passed
                                    ' the prefix check becomes editable.
                                    result = True
                                End If

                            End If
                        End If
                        ' The customizable base files are editable whatever the checks above
                        ' decided, though the interface-file check below can still lock them.
                        If IsCustomizableBasePage(absoluteFilePath) Then
                            result = True
                        End If

                    Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeType.CSharpCodeBehind

                        ' We want to allow users to edit the page class derivation file only
                        ' when it exists inside the actual code directory

                        Dim codeBehindFilePath As String = treeNode.Tag

                        ' Code-behind files follow the same prefix rule as class files, but
                        ' without the Data Access Layer exception.
                        Dim fileNameWithoutExt As String = System.IO.Path.GetFileNameWithoutExtension(codeBehindFilePath)
                        Dim indexOf As Integer = StringUtils.InvariantUCase(codeBehindFilePath).IndexOf(StringUtils.InvariantUCase(fileNameWithoutExt))
                        If indexOf >= 0 Then

                            ' A file with the BaseClassName stays readonly when the same file, without the
                            ' BaseClassName, exists inside the code directory.
                            If Not StringUtils.InvariantUCase(fileNameWithoutExt).StartsWith(StringUtils.InvariantUCase(NamingPolicy.GetBaseControlClassName(""))) _
                               OrElse Not IO.File.Exists(codeBehindFilePath.Remove(indexOf, NamingPolicy.GetBaseControlClassName("").Length)) Then
                                result = True
                            End If
                        End If
                        If IsCustomizableBasePage(codeBehindFilePath) Then
                            result = True
                        End If

                    ' Style sheets, config, report, Word and sitemap nodes are always editable
                    ' unless the interface-file check below applies.
                    Case DesignerTreeNode.TreeNodeType.StyleSheet
                        result = True

                    Case DesignerTreeNode.TreeNodeType.Config
                        result = True

                    Case DesignerTreeNode.TreeNodeType.Report
                        result = True

                    Case DesignerTreeNode.TreeNodeType.Word
                        result = True

                    Case DesignerTreeNode.TreeNodeType.Sitemap
                        result = True

                End Select

                ' Now that we have done the initial processing on the web page file determine if want to 
                ' make the file as a read only file to ensure that user does not put in the 
                ' copyrights in to the file.
                If Not (IsNothing(treeNode)) AndAlso Not (IsNothing(treeNode.Tag)) Then
                    ' This runs last so that it overrides every case above; the file name and
                    ' directory are passed separately.
                    Dim filePath As String = treeNode.Tag
                    If ApplicationFunctions.IsInterfaceFile(System.IO.Path.GetFileName(filePath), True, System.IO.Path.GetDirectoryName(filePath)) Then
                        result = False
                    End If
                End If

            End If

            Return result
        End Function

        ''' <summary>
        ''' The common error path for preview code. It logs the exception and then either aborts the
        ''' preview on out-of-memory or shows the error dialog when required. Returns an empty
        ''' string for Nothing or out-of-memory, and otherwise a red HTML message that callers can
        ''' insert into the preview.
        ''' </summary>
        Friend Shared Function HandleException(ByVal ex As Exception) As String
            If IsNothing(ex) Then
                Return "" ' nothing to do.
            End If

            CommonUtils.LogUnhandledException(ex)

            ' Out-of-memory is recognised by the type name appearing in the message text, not by
            ' the exception's type; the shared abort flag it sets stays raised, since nothing in
            ' this class clears it.
            If ex.Message.IndexOf("OutOfMemoryException") >= 0 Then
                _abortPreview = True

                MessageBox.Show("There is insufficient memory to preview this page.  Please close other applications or restart GalvaVik Designer.", _
                                "Out of Memory", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
            End If

            If GlobalErrorDialog.ExceptionDialogNeeded(ex) Then
                Using dlg As New GlobalErrorDialog(ex)
                    dlg.ShowDialog()
                End Using
            End If

            ' The message is placed into markup as it stands, wrapped in the same red font tag as
            ' exceptionPrefix and exceptionSuffix.
            Return "<font color=""red"">Exception occurred during preview: " + ex.Message + "</font>"
        End Function

        ''' <summary>
        ''' Turns each CR LF pair into a single LF; Nothing gives an empty string rather than
        ''' Nothing.
        ''' </summary>
        Friend Shared Function ConvertDosStringToUnixString(ByVal str As String) As String
            If (IsNothing(str)) Then
                Return "" ' nothing to do.
            End If

            Return str.Replace(vbCrLf, vbLf)
        End Function

        ''' <summary>
        ''' Every LF gains a CR in front, including an LF that already follows a CR, so "a" CR LF
        ''' "b" becomes "a" CR CR LF "b"; Nothing gives an empty string.
        ''' </summary>
        Friend Shared Function ConvertUnixStringToDosString(ByVal str As String) As String
            If (IsNothing(str)) Then
                Return "" ' nothing to do.
            End If

            Return str.Replace(vbLf, vbCrLf)
        End Function

        ''' <summary>
        ''' Maps the node type to an icon file name; unlisted types give an empty string. The node
        ''' must not be Nothing, since its NodeType is read at once. C# and VB code-behind nodes
        ''' share one icon, and table and field nodes share another.
        ''' </summary>
        Friend Shared Function GetImageFilenameForFileType(ByVal treeNode As GalvaVik.DesignerUI.DesignerTreeNode) As String
            Dim imageFilename As String = ""
            Select Case treeNode.NodeType
                Case DesignerTreeNode.TreeNodeType.ApplicationDocumentation
                    imageFilename = "html.gif"
                Case DesignerTreeNode.TreeNodeType.Ascx
                    imageFilename = "ascx.gif"
                Case DesignerTreeNode.TreeNodeType.Aspx
                    imageFilename = "aspx.gif"
                Case DesignerTreeNode.TreeNodeType.BaseClassesDocumentation
                    imageFilename = "html.gif"
                Case DesignerTreeNode.TreeNodeType.Config
                    imageFilename = "config.gif"
                Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                    imageFilename = "database.gif"
                Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                    imageFilename = "query.gif"
                Case DesignerTreeNode.TreeNodeType.DatabaseTable
                    imageFilename = "table_normal.gif"
                Case DesignerTreeNode.TreeNodeType.DatabaseView
                    imageFilename = "view_normal.gif"
                Case DesignerTreeNode.TreeNodeType.DatabaseField
                    imageFilename = "table_normal.gif"
                Case DesignerTreeNode.TreeNodeType.Folder
                    imageFilename = "folder.gif"
                Case DesignerTreeNode.TreeNodeType.Generic
                    imageFilename = "Blank.gif"
                Case DesignerTreeNode.TreeNodeType.Html
                    imageFilename = "html.gif"
                Case DesignerTreeNode.TreeNodeType.Sql
                    imageFilename = "sql.gif"
                Case DesignerTreeNode.TreeNodeType.VisualBasicClass
                    imageFilename = "vb.gif"
                Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
                    imageFilename = "aspx.vb.gif"
                Case DesignerTreeNode.TreeNodeType.CSharpClass
                    imageFilename = "cs.gif"
                Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                    imageFilename = "aspx.vb.gif"
                Case DesignerTreeNode.TreeNodeType.StyleSheet
                    imageFilename = "css.gif"
                Case DesignerTreeNode.TreeNodeType.Report
                    imageFilename = "report.gif"
                Case DesignerTreeNode.TreeNodeType.Word
                    imageFilename = "word.gif"
                Case DesignerTreeNode.TreeNodeType.Sitemap
                    imageFilename = "sitemap.gif"
            End Select
            Return imageFilename
        End Function

        ''' <summary>
        ''' Builds a readable type label from the node type, and for code-behind and SQL nodes from
        ''' the path held in Tag. Unlisted types, and code-behind paths matching neither pattern,
        ''' give an empty string.
        ''' </summary>
        Friend Shared Function GetFileTypeForFile(ByVal treeNode As GalvaVik.DesignerUI.DesignerTreeNode) As String
            Dim fileType As String = ""
            Select Case treeNode.NodeType
                Case DesignerTreeNode.TreeNodeType.Ascx
                    fileType = "Component"
                Case DesignerTreeNode.TreeNodeType.Aspx
                    fileType = "Page"
                Case DesignerTreeNode.TreeNodeType.Html
                    fileType = "Page"
                Case DesignerTreeNode.TreeNodeType.VisualBasicClass
                    fileType = "Visual Basic code"
                Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
                    ' Only the path is lower-cased. The match must not start at index 0, and the
                    ' extension comes from the application's code language, while the C# case
                    ' below checks a fixed ".cs".
                    If CStr(treeNode.Tag).ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(".aspx." + CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())) > 0 Then
                        fileType = "Page code-behind"
                    ElseIf CStr(treeNode.Tag).ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(".ascx." + CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())) > 0 Then
                        fileType = "Component code-behind"
                    End If
                Case DesignerTreeNode.TreeNodeType.CSharpClass
                    fileType = "C# code"
                Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                    If CStr(treeNode.Tag).ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(".aspx.cs") > 0 Then
                        fileType = "Page code-behind"
                    ElseIf CStr(treeNode.Tag).ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(".ascx.cs") > 0 Then
                        fileType = "Component code-behind"
                    End If
                Case DesignerTreeNode.TreeNodeType.Folder
                    fileType = "Folder"
                Case DesignerTreeNode.TreeNodeType.Sql
                    ' SQL files are named by suffix, e.g. "OrdersGetList.sql" gives "Get List
                    ' Stored Procedure". The checks are case-sensitive, so a path ending in ".SQL"
                    ' gets no label at all.
                    Dim sqlFilePath As String = treeNode.Tag
                    Dim sproctype As String = ""
                    If sqlFilePath.EndsWith(".sql") Then
                        ' No suffix in this chain is the tail of another: "DeleteRecords.sql" does
                        ' not end in "Delete.sql", and "GetList.sql" does not end in "Get.sql", so
                        ' the order of the tests does not change the result.
                        If sqlFilePath.EndsWith("Add.sql") Then
                            sproctype = "Add"
                        ElseIf sqlFilePath.EndsWith("Delete.sql") Then
                            sproctype = "Delete"
                        ElseIf sqlFilePath.EndsWith("DeleteRecords.sql") Then
                            sproctype = "DeleteRecords"
                        ElseIf sqlFilePath.EndsWith("DrillDown.sql") Then
                            sproctype = "DrillDown"
                        ElseIf sqlFilePath.EndsWith("Export.sql") Then
                            sproctype = "Export"
                        ElseIf sqlFilePath.EndsWith("Get.sql") Then
                            sproctype = "Get"
                        ElseIf sqlFilePath.EndsWith("GetList.sql") Then
                            sproctype = "GetList"
                        ElseIf sqlFilePath.EndsWith("GetStats.sql") Then
                            sproctype = "GetStats"
                        ElseIf sqlFilePath.EndsWith("Update.sql") Then
                            sproctype = "Update"
                        End If
                        Select Case sproctype
                            Case "Add"
                                fileType = "Add Record Stored Procedure"
                            Case "Delete"
                                fileType = "Delete Record Stored Procedure"
                            Case "DeleteRecords"
                                fileType = "Delete Records Stored Procedure"
                            Case "DrillDown"
                                fileType = "Drill Down Stored Procedure"
                            Case "Export"
                                fileType = "Export Records Stored Procedure"
                            Case "Get"
                                fileType = "Get Record Stored Procedure"
                            Case "GetList"
                                fileType = "Get List Stored Procedure"
                            Case "GetStats"
                                fileType = "Get Statistics Stored Procedure"
                            Case "Update"
                                fileType = "Update Record Stored Procedure"
                            Case Else
                                ' Unexpected file.
                                fileType = "Unknown Stored Procedure"
                        End Select
                    End If
            End Select
            Return fileType
        End Function

        ''' <summary>
        ''' Replaces only the last occurrence of findMeStr, found by comparing upper-cased copies,
        ''' so case is ignored. For example ("a.HTML.html", ".html", ".aspx") gives "a.HTML.aspx". A
        ''' Nothing input or search string returns the original unchanged, and no match also returns
        ''' it unchanged.
        ''' </summary>
        Friend Shared Function ReplaceLastString(ByVal originalString As String, ByVal findMeStr As String, ByVal replacementString As String) As String
            If IsNothing(originalString) OrElse IsNothing(findMeStr) Then
                Return originalString
            End If
            Dim result As String = originalString
            Dim lastIndexOf As Integer = result.ToUpper(System.Globalization.CultureInfo.InvariantCulture).LastIndexOf(findMeStr.ToUpper(System.Globalization.CultureInfo.InvariantCulture))

            If lastIndexOf >= 0 Then
                If lastIndexOf = 0 Then
                    result = replacementString + result.Substring(lastIndexOf + findMeStr.Length)
                Else
                    result = result.Substring(0, lastIndexOf) + replacementString + result.Substring(lastIndexOf + findMeStr.Length)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Cache of the last table and column schema and their names, used by FormatColumn and
        ''' emptied by ClearTBFInfo.
        ''' </summary>
        Private Shared _lastTableSchema As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = Nothing
        Private Shared _lastColumnSchema As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Nothing
        Private Shared _lastTableName As String = ""
        Private Shared _lastColumnName As String = ""
        ''' <summary>
        ''' Raised by HandleException when memory runs out, so that preview code can stop.
        ''' </summary>
        Friend Shared _abortPreview As Boolean = False

        Friend Shared _isVertical As Boolean = False
        Friend Shared _isPreviewMode As Boolean = True ' Defaults to preview

        ''' <summary>
        ''' The current and previous preview HTML, both starting empty.
        ''' </summary>
        Friend Shared _HTMLContent As String = ""
        Private Shared _previousHTMLContent As String = ""
        Private Shared _imageSrc As String = ""

        Friend Shared _previousShownMenuItem As String = ""
        Friend Shared _previousShownMenuItemShown As Boolean = False

        ''' <summary>
        ''' The shared HTML editor instance, Nothing until some caller assigns it.
        ''' </summary>
        Friend Shared _editor As PageBuilder.HTMLEditor = Nothing

        ''' <summary>
        ''' Any change to all entities, a DB connection, a DB server, page bindings or a table
        ''' empties the schema cache, since the cached definitions may no longer match; other entity
        ''' types keep it.
        ''' </summary>
        Friend Shared Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
            Select Case e.Type
                Case EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityType.DBConnection, EntityChangeEventArgs.EntityType.DBServer, EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityType.Table
                    ClearTBFInfo()
            End Select
        End Sub

        Friend Shared Sub ClearTBFInfo()
            _lastTableName = ""
            _lastColumnName = ""
            _lastTableSchema = Nothing
            _lastColumnSchema = Nothing
        End Sub

        ''' <summary>
        ''' Clears only the column half of the cache, leaving the cached table definition and name
        ''' in place.
        ''' </summary>
        Private Shared Sub temporaryResetFunction()
            _lastColumnSchema = Nothing
            _lastColumnName = ""
        End Sub


        ''' <summary>
        ''' Maps a layout path to its definition file and checks that the file parses as XML before
        ''' loading it through the cache. When the file is missing it builds a placeholder whose
        ''' attributes are taken from the path. This never returns Nothing: every failure ends in an
        ''' empty ComponentDefinition.
        ''' </summary>
        Friend Shared Function GetComponentDefinition(ByVal layoutPath As String) As GalvaVik.Designer.Cdf.ComponentDefinition
            Try
                '---- A quick hack to work around weird bug whereby layoutPath is being specified with
                '---- an extension (rather than .html) in PreviewContentPage.  Need to find a better solution.

                If layoutPath.EndsWith(".aspx") Then
                    ' .aspx and .ascx layout paths are mapped to the .html layout, so that the
                    ' same definition file is found for each.
                    layoutPath = layoutPath.Replace(".aspx", ".html")
                End If

                If layoutPath.EndsWith(".ascx") Then
                    layoutPath = layoutPath.Replace(".ascx", ".html")
                End If

                Dim cdfName As String
                '' If the file Name is not full-Path, make it full, looking at the project-directory
                cdfName = CommonUtils.GetCDFNameFromTemplateName(layoutPath)

                Dim componentDef As Designer.Cdf.ComponentDefinition = Nothing

                If System.IO.File.Exists(cdfName) Then

                    ' Create dummy object and use it to try reading XML - if we get
                    ' an exception, then catch it and display an error message. This helps us to
                    ' find the file that has the XML error, which otherwise can be very tough
                    ' without actually trying new page.

                    Dim fileContent As String, xmlbase As Xml.XmlDocument
                    Try
                        ' A trial parse of the raw text: malformed XML shows a message naming the
                        ' file, is logged, and returns an empty definition without ever calling
                        ' the cache loader.
                        fileContent = CacheUtilsCommon.GetFile(cdfName)
                        xmlbase = New System.Xml.XmlDocument()
                        xmlbase.LoadXml(fileContent)
                    Catch ex As Exception

                        System.Windows.Forms.MessageBox.Show("Error reading XML file: " + cdfName + " Exception: " + ex.Message, "Error Reading File", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
                        CommonUtils.LogException(ex, "Error reading XML file", "GetComponentDefinition", EventLogEntryType.Error)
                        Return New GalvaVik.Designer.Cdf.ComponentDefinition()
                    End Try

                    Try
                        ' Cache load failures are swallowed, and an empty definition is returned instead.
                        componentDef = CacheUtils.GetComponentDefinition(cdfName)
                    Catch ex As Exception

                    End Try
                    ' A Nothing result from the cache is also turned into an empty definition.
                    If componentDef Is Nothing Then
                        Return New GalvaVik.Designer.Cdf.ComponentDefinition()
                    End If
                    Return componentDef

                End If

                ' If the file does not exist, create a dummy cdf and return that.
                ' We dont expect this to happen. But this code is needed to display the component/page title.
                ' Otherwise the names on the page will reflect as "ComponentDefinition".

                componentDef = New Designer.Cdf.ComponentDefinition()

                ' Need to parse layoutPath to find out Name of the page, 
                ' and the containing folder
                Dim layout As String = ""
                Dim generateDirectory As String = ""
                Dim compDefName As String = ""

                ' Splits on the last two backslashes. "C:\Proj\Orders\ShowOrders.html" gives
                ' layout "Orders\ShowOrders.html", directory "Orders" and name "ShowOrders". With
                ' fewer than two backslashes all three stay empty.
                Dim ihtmlLength As Integer = layoutPath.LastIndexOf("\")
                If ihtmlLength >= 0 Then
                    Dim ilayoutIndex As Integer = layoutPath.LastIndexOf("\", ihtmlLength - 1)

                    If ilayoutIndex >= 0 Then
                        layout = layoutPath.Substring(ilayoutIndex + 1)
                        generateDirectory = layoutPath.Substring(ilayoutIndex + 1, ihtmlLength - ilayoutIndex - 1)
                        compDefName = layoutPath.Substring(ihtmlLength + 1)
                        compDefName = compDefName.Replace(".html", "")

                    End If
                End If

                ' The placeholder stores the device size as the text "2", a type of "Page", and
                ' empty display name and description.
                componentDef.CreateOrUpdateSelfAttribute("GenerateDirectory", generateDirectory)
                componentDef.CreateOrUpdateSelfAttribute("DeviceSize", CStr(2))
                componentDef.CreateOrUpdateSelfAttribute("Name", compDefName)
                componentDef.CreateOrUpdateSelfAttribute("DisplayName", "")
                componentDef.CreateOrUpdateSelfAttribute("Layout", layout)
                componentDef.CreateOrUpdateSelfAttribute("Type", "Page")
                componentDef.CreateOrUpdateSelfAttribute("Description", "")

                Return componentDef
            Catch ex As Exception
                ' The error is reported through HandleException, and control falls through to
                ' return an empty definition.
                HandleException(ex)
            End Try

            Return New GalvaVik.Designer.Cdf.ComponentDefinition()

        End Function

        ''' <summary>
        ''' Display width by OLE DB type: Currency gives 15 when the column's logical type is
        ''' "Currency" and 10 otherwise, Integer gives 10, BigInt and Double give 15, and every
        ''' other type gives -1.
        ''' </summary>
        Private Shared Function GetNumericColumnWidth(ByVal column As GalvaVik.Designer.SchemaManagement.ColumnDefinition) As Int32
            Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
                Case OleDbType.Currency
                    ' Will handle formatting of money elsewhere.
                    If column.Type = "Currency" Then
                        Return 15
                    Else
                        Return 10
                    End If

                Case OleDbType.Integer
                    Return 10

                Case OleDbType.BigInt, OleDbType.Double
                    Return 15

                Case Else
                    Return -1

            End Select
        End Function

        ''' <summary>
        ''' Decimal places for a column. The "Currency" logical type takes the current culture's
        ''' currency digits, Single gives 4 and Double gives 8. Other types parse the digits after
        ''' the separator in LengthSet: "18,2" becomes "18.2" and gives 2, "10" and "10." give 0,
        ''' and a non-numeric tail makes Integer.Parse throw.
        ''' </summary>
        Private Shared Function GetScale(ByVal column As GalvaVik.Designer.SchemaManagement.ColumnDefinition) As Int32
            If column.Type = "Currency" Then
                Return System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits
            End If

            Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
                Case OleDbType.Single
                    Return 4
                Case OleDbType.Double
                    Return 8
                Case Else
                    Dim lengthSet As String = column.LengthSet.Replace(",", ".")
                    Dim digitSeparator As Integer = lengthSet.IndexOf("."c)

                    If ((digitSeparator < 0) OrElse (digitSeparator + 1 = lengthSet.Length)) Then
                        Return 0
                    Else
                        Return Integer.Parse(lengthSet.Substring(digitSeparator + 1))
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Decimal and Numeric columns count as integers only when GetScale returns 0, so a
        ''' Currency-typed decimal column follows the culture's digits. The four integer OLE DB
        ''' types are always integers, and everything else is not.
        ''' </summary>
        Private Shared Function IsNumericColumnInteger(ByVal column As GalvaVik.Designer.SchemaManagement.ColumnDefinition) As Boolean
            Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
                Case OleDbType.Decimal, OleDbType.Numeric
                    Return GetScale(column) = 0

                Case OleDbType.BigInt, OleDbType.Integer, OleDbType.SmallInt, OleDbType.TinyInt
                    Return True

            End Select

            Return False
        End Function

        ''' <summary>
        ''' True only when the column's database type maps to the OLE DB DBTimeStamp type.
        ''' </summary>
        Private Shared Function IsBinaryColumnTimestamp(ByVal column As GalvaVik.Designer.SchemaManagement.ColumnDefinition) As Boolean
            Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
                Case OleDbType.DBTimeStamp
                    Return True
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Exact, case-sensitive match against the two styles; any other spelling gives False.
        ''' </summary>
        Private Shared Function IsDisplayStyleInputField(ByVal displayStyle As String) As Boolean
            Select Case displayStyle
                Case "TextBox", "FileUpload"
                    Return True

            End Select

            Return False
        End Function

        ''' <summary>
        ''' Reads the cached _lastColumnSchema. With no foreign-key display set, the value is
        ''' formatted through the column, using the format string when it is not empty. Otherwise
        ''' the raw value's text is returned. If the cache is Nothing, the member access throws, and
        ''' the Catch reports it and returns an empty string.
        ''' </summary>
        Private Shared Function FormatColumn(ByVal column As BaseClasses.Data.BaseColumn, ByVal value As BaseClasses.Data.ColumnValue, ByVal displayStyle As String, ByVal format As String) As String
            Try
                ' Drop-Down lists should always be previewed generically
                If (IsNothing(_lastColumnSchema.ForeignKeyColumnDisplay)) OrElse _
                   (_lastColumnSchema.ForeignKeyColumnDisplay = "") Then

                    If format <> "" Then
                        Return column.ToDisplayString(value, format)
                    Else
                        Return column.ToDisplayString(value)
                    End If
                Else
                    Return value.ToString()
                End If
            Catch ex As Exception
                HandleException(ex)
                Return ""
            End Try
        End Function

        'the below was added for the calendar support
        Friend Shared Function GetFastSavedDataColumn(ByVal tableName As String, _
                                                      ByVal columnInternalName As String) As BaseClasses.Data.BaseColumn

            ' Gets the "primary" table-definition loader from the cache and looks the table up,
            ' ignoring lookup errors. It returns the column with the given internal name, or
            ' Nothing when the loader, the table or the column is missing.
            Dim tDefLoader As GalvaVik.Designer.TableDefinitionLoader = Nothing
            Dim tableDefinition As BaseClasses.Data.TableDefinition = Nothing
            Dim dtc As BaseClasses.Data.BaseColumn = Nothing

            tDefLoader = GalvaVik.Designer.CacheUtils.GetTableDefinitionLoader("primary")
            If Not IsNothing(tDefLoader) Then
                Try
                    tableDefinition = tDefLoader.GetTableDefinition(tableName)
                Catch ex As Exception
                End Try
                If Not IsNothing(tableDefinition) Then
                    dtc = tableDefinition.ColumnList.GetByInternalName(columnInternalName)

                End If

            End If

            Return dtc

        End Function

        ''' <summary>
        ''' Returns the producer compositor's PageSize-Consumers property. consumerFound tells a
        ''' property that exists, even with an empty value, apart from one that is absent, both of
        ''' which can return an empty string. componentDef must not be Nothing.
        ''' </summary>
        Friend Shared Function GetConsumers(ByVal producerName As String, ByVal componentDef As Designer.Cdf.ComponentDefinition, ByRef consumerFound As Boolean) As String

            consumerFound = False

            If (componentDef.IsCompositorExisting(producerName)) Then
                Dim compositorAttributeGroup As Designer.Cdf.ComponentAttributeGroup = componentDef.GetCompositor(producerName, False)
                Const pageSizeConsumers As String = "PageSize-Consumers"

                If (compositorAttributeGroup.IsPropertyExists(pageSizeConsumers, False)) Then
                    consumerFound = True
                    Return compositorAttributeGroup.GetPropertyString(pageSizeConsumers, False, Nothing)
                End If
            End If

            Return ""
        End Function

        ''' <summary>
        ''' Finds the first &lt;GEN:TEMPLATE marker and then the first FILE=" after it, ignoring
        ''' case, and takes the text up to the next quote as the template file. For example
        ''' FILE="Menu\Top.html" gives "Menu\Top.html". Its thumbnail path is looked up, falling
        ''' back to the no-image thumbnail when missing. The result is always wrapped in quotes.
        ''' </summary>
        Friend Shared Function GetImagePathForMenuPanel(ByVal menuFilePath As String) As String

            Dim imagePath As String
            Dim panelContent As String

            Dim panelContentImageUrlFind As String = "<GEN:TEMPLATE"
            Dim panelContentImageUrlFind2 As String = "FILE\s*=\s*"""
            Dim position As Integer = -1

            ' get the panel content
            If System.IO.File.Exists(menuFilePath) Then
                ' When the menu file does not exist, panelContent stays Nothing and the method
                ' returns a pair of empty quotes.
                panelContent = CommonUtils.ReadTextFile(menuFilePath)
            End If

            imagePath = ""

            If Not IsNothing(panelContent) Then
                If panelContent <> "" Then
                    Dim filen As String
                    Dim p As Integer

                    ' first look for the image tag in the menu - if none, return a placeholder
                    p = -1

                    If System.Text.RegularExpressions.Regex.IsMatch(panelContent, panelContentImageUrlFind, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then

                        ' The FILE search starts just past the marker, so an attribute appearing
                        ' before the marker is never used.
                        p = System.Text.RegularExpressions.Regex.Match(panelContent, panelContentImageUrlFind, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Index + System.Text.RegularExpressions.Regex.Match(panelContent, panelContentImageUrlFind, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Length
                        Dim ImageUrlFindRE As New Regex(panelContentImageUrlFind2, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                        If (ImageUrlFindRE.IsMatch(panelContent, p)) Then

                            ' this is the file of the template used by the menu user control 
                            ' so get the thumbnail image for this template, if any
                            position = ImageUrlFindRE.Match(panelContent, p).Index + ImageUrlFindRE.Match(panelContent, p).Length
                            ' The closing quote is searched for from the start of the value; a
                            ' value with no closing quote gives a negative length, and Substring
                            ' throws to the caller, as nothing here catches it.
                            Dim pEnd As Integer = panelContent.IndexOf("""", position)
                            filen = panelContent.Substring(position, (pEnd - position))

                            imagePath = PanelTemplateManager.GetImageThumbnailPath(filen, "")
                            If (imagePath = "") OrElse Not (System.IO.File.Exists(imagePath)) Then

                                '' image file not found;  display a default "no image" file
                                imagePath = SharedUtils.GetNoImageThumbnailPath()
                            End If

                        End If

                    End If

                End If
            End If
            ' The quotes let callers drop the result straight into an HTML attribute value.
            imagePath = """" + imagePath + """"
            Return imagePath

        End Function

        ''' <summary>
        ''' Swaps ASP.NET server tags for plain HTML approximations in the preview. Most
        ''' replacements end in "&lt;!", so the rest of the original tag, its attributes and closing
        ''' "&gt;", turns into a "&lt;!...&gt;" construct that browsers ignore. Image tags become
        ''' "&lt;img" and keep their attributes. "&lt;asp:ImageButton" must be replaced before its
        ''' prefix "&lt;asp:Image", or it would become "&lt;imgButton".
        ''' </summary>
        Private Shared Sub ReplaceASPTags(ByRef stringToReplace As String)
            ReplaceASPString(stringToReplace, "<asp:radiobuttonlist", "<table border=0><tr><td><input type=""radio"">Item 1</td></tr><tr><td><input type=""radio"">Item 2</td></tr><tr><td><input type=""radio"">Item 3</td></tr></table><!")
            ReplaceASPString(stringToReplace, "<asp:textbox", "<input type=""text""><!")
            ReplaceASPString(stringToReplace, "<asp:label", "MyText<!")
            ReplaceASPString(stringToReplace, "<asp:checkbox", "<input type=""checkbox"">CheckboxText<!")
            ReplaceASPString(stringToReplace, "<asp:listbox", "<select disabled size=""4""><!")
            ReplaceASPString(stringToReplace, "<asp:listitem", "<option><!")
            ReplaceASPString(stringToReplace, "<asp:listitem", "<option><!")
            ReplaceASPString(stringToReplace, "<asp:listitem", "<option><!")
            ReplaceASPString(stringToReplace, "<asp:listitem", "<option><!")
            ReplaceASPString(stringToReplace, "<asp:listitem", "<option><!")
            ReplaceASPString(stringToReplace, "<asp:ImageButton", "<img")
            ReplaceASPString(stringToReplace, "<asp:Image", "<img")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")
            ReplaceASPString(stringToReplace, "</asp:radiobuttonlist", "<!")
            ReplaceASPString(stringToReplace, "</asp:dropdownlist", "</select><!")
            ReplaceASPString(stringToReplace, "</asp:listbox", "</select><!")
            ReplaceASPString(stringToReplace, "</asp:listitem", "</option><!")

        End Sub

        ''' <summary>
        ''' Replaces every case-insensitive occurrence, rescanning an upper-cased copy each time.
        ''' After a replacement the search resumes at the match position plus the search length plus
        ''' one, measured in the rewritten string. A match at the very end leaves the position
        ''' unchanged, and the search then runs again over the new text.
        ''' </summary>
        Private Shared Sub ReplaceASPString(ByRef previewString As String, ByVal searchString As String, ByVal replacementString As String)
            Dim startPos As Integer = 0

            While (startPos >= 0)
                Dim compareString As String = previewString.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                startPos = compareString.IndexOf(searchString.ToUpper(System.Globalization.CultureInfo.InvariantCulture), startPos)

                If (startPos >= 0) Then
                    Dim substr1 As String = ""
                    Dim substr2 As String = ""

                    If ((startPos > 0)) Then
                        substr1 = previewString.Substring(0, startPos)
                    End If

                    If ((startPos + searchString.Length <= compareString.Length - 1)) Then
                        substr2 = previewString.Substring(startPos + searchString.Length)
                        startPos = startPos + searchString.Length + 1
                        If (startPos >= compareString.Length) Then
                            startPos = -1
                        End If
                    End If

                    previewString = substr1 + replacementString + substr2
                End If
            End While
        End Sub

        ' This doesn't properly handle nested blocks, something our design-time code doesn't support.
        Friend Shared Sub RemoveAllBlocks(ByRef result As String, ByVal startTag As String, ByVal endTag As String)
            ' Cuts every block from startTag through the next endTag, both inclusive, comparing
            ' upper-cased copies. For example "a<!--X-->b<!--Y-->c" with "<!--" and "-->" gives
            ' "abc". The search resumes at the cut point so that adjacent blocks are removed too,
            ' and a start tag with no end tag after it stops the loop, leaving that tag and the
            ' rest of the text in place.
            Dim lastIndexOf As Integer
            Dim compareString As String = result.ToUpper()

            lastIndexOf = compareString.IndexOf(startTag.ToUpper())

            While (lastIndexOf >= 0)
                Dim startIndex As Integer = lastIndexOf
                Dim endIndex As Integer = compareString.IndexOf(endTag.ToUpper(), startIndex)

                If (endIndex < 0) Then
                    Exit While ' This routine was only called if there are matching end tags thought the
                    ' template, so this should be an error condition.  But rather than throw an exception
                    ' which the user can't do anything about, we just give fewer comments than would be
                    ' ideal for preview.
                End If

                result = result.Substring(0, startIndex) + result.Substring(endIndex + endTag.Length)
                compareString = result.ToUpper()
                ' When the removed block ran to the end of the string, there is nothing left to
                ' scan.
                If (startIndex >= compareString.Length) Then
                    Exit While
                End If
                lastIndexOf = compareString.IndexOf(startTag.ToUpper(), startIndex)
            End While
        End Sub

        ''' <summary>
        ''' Returns the named compositor, or Nothing when the binding is Nothing, the name is empty
        ''' or the compositor does not exist. In VB a Nothing name equals "", so it is treated as
        ''' empty. Exceptions are reported through HandleException, and Nothing is returned.
        ''' </summary>
        Friend Shared Function GetCompositor(ByVal componentBinding As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal name As String) As GalvaVik.Designer.Cdf.ComponentAttributeGroup
            Dim compositor As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
            Try
                If Not IsNothing(componentBinding) AndAlso name <> "" AndAlso componentBinding.IsCompositorExisting(name) Then

                    compositor = componentBinding.GetCompositor(name, False)
                End If
            Catch ex As Exception
                HandleException(ex)
            End Try

            Return compositor

        End Function

    End Class


End Namespace
