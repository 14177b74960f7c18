' Switches a generated application between right-to-left and left-to-right layout by copying
' direction-specific theme files over the file names the application uses. SetupAppThemeDirection
' handles one direction per call. It copies a per-direction BaseStyles stylesheet into each theme
' color's style folder. It then overwrites menu, button bar, pagination, sign-in and mobile images
' with their ".rtl" or ".ltr" variants through SwitchThemeSpecificImages, and finally mirrors the
' arrow images in a shared date selector page. With testMode set, the same targets are only
' checked for write permission, and the unwritable ones are collected instead of written.
' IsRightToLeftTheme reads a theme's stylesheet to tell its direction, and JoinConnectionTable and
' SplitConnectionTable pack and unpack a connection name and table name around the
' UniqueConnectionTable separator.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports ComponentDefinition
Imports System.Data.Odbc
Imports GalvaVik.Designer.Cdf
Imports CustomDataGridView
Imports GalvaVik.DesignerUI.Wizards
Imports LayoutDefintiion
Imports System.Web

Namespace Designer

Friend Partial Class AppWizardUtils

    ''' <summary>
    ''' Returns the target paths that could not be written, or an empty list when nothing was
    ''' reported. The date selector page is read up front, the arrow swaps are applied to a builder
    ''' inside the direction branch, and the page is written once at the end. Outside test mode, a
    ''' missing direction stylesheet throws InvalidOperationException, and nothing after that point
    ''' is written for any later color.
    ''' </summary>
    Friend Shared Function SetupAppThemeDirection(ByVal appDir As String, ByVal appTheme As String, ByVal isRightToLeftLanguage As Boolean, Optional ByVal testMode As Boolean = False, Optional ByVal showWarnings As Boolean = False) As List(Of String)
        Dim filesCanNotBeWritten As New List(Of String)
        Dim swappedImage As Boolean
        Dim appName As String
        ' The date selector page is located under SharedUtils.GetApplicationDirectory() rather
        ' than under appDir; if it is absent, ArrowsExist stays False and every date selector step
        ' is skipped.
        Dim themeLocation As String = SharedUtils.GetApplicationDirectory() & "\Shared\DateSelector.html"
        ' Each arrow name ends with a double quote, so a match needs the file name to be followed
        ' directly by a closing quote: src="images/arrow_left.gif" matches, while
        ' arrow_left.gif?x=1" does not.
        Dim leftArrowNoHead As String = "/arrow_beg.gif"""
        Dim leftArrow As String = "/arrow_left.gif"""
        Dim rightArrow As String = "/arrow_right.gif"""
        Dim rightArrowNoHead As String = "/arrow_end.gif"""
        ' Temporary marker for the three-step swaps (left to marker, right to left, marker to
        ' right), so the two names trade places instead of both ending up as the same name.
        Dim ReplaceString As String = "LANRODEX_TEMP_IMAGE"

        Dim dateHTML As String = Nothing
        Dim dateBuilder As StringBuilder = Nothing
        Dim ArrowsExist As Boolean = False

        If System.IO.File.Exists(themeLocation) Then
            dateHTML = CommonUtils.ReadTextFile(themeLocation)
            ' The builder starts with the same text kept in dateHTML; the swaps change only the
            ' builder, and dateHTML stays as read from disk.
            dateBuilder = New StringBuilder(dateHTML)
            ArrowsExist = True
        End If

        ' The application name replaces "{ProjectTemplate}" in the copied stylesheets further
        ' down; the option is read for the Large device size.
        appName = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)

        Dim sourcePath As String
        ' The menu thumbnail images are switched inside the theme folder itself; sourceDir is
        ' reassigned to appDir\Images before the remaining images are handled.
        Dim sourceDir As String = SharedUtils.GetDesignThemesPath(appTheme & "\Menu Panels\Thumbnails", "")

        Dim themeColors As New List(Of String)
        ' A theme for which IsCameleonTheme is true yields one entry per color variation, so the
        ' stylesheet step runs once per color; any other theme gives a one-item list holding the
        ' theme name.
        Dim isCameleonTheme As Boolean = SharedUtils.IsCameleonTheme(appTheme)
        If isCameleonTheme Then
            themeColors = SharedUtils.GetCameleonThemeColors(appTheme)
        Else
            themeColors.Add(appTheme)
        End If
        Dim appCssCombinedFileName As String

        Dim cssFileName As String
        Dim targetFileName As String
        Dim color As String
        Dim tempContents As String
        If isRightToLeftLanguage Then

            ' Each color has its own BaseStyles.css in its current style directory, and the
            ' right-to-left source replaces that file wholesale.
            For Each color In themeColors
                cssFileName = SharedUtils.GetDesignThemesPath(color, "BaseStyles.RightToLeft.css")
                If isCameleonTheme Then
                    ' Overrides the path computed on the line above: the source is taken from the
                    ' Variations subfolder of the parent theme, e.g. theme "T" with color "Blue"
                    ' reads T's folder\Variations\Blue\BaseStyles.RightToLeft.css.
                    cssFileName = SharedUtils.GetDesignThemesPath(appTheme, "") & "\Variations\" & color & "\BaseStyles.RightToLeft.css"
                End If
                ' The target is always named BaseStyles.css, so the direction applied by the most
                ' recent call is the one the application uses.
                appCssCombinedFileName = Path.Combine(SharedUtils.GetApplicationCurrentStyleDirectory(color, False), "BaseStyles.css")

                ' Test mode never throws here, so a dry run can still report unwritable targets
                ' even when a source stylesheet is missing.
                If Not File.Exists(cssFileName) And Not testMode Then
                    Throw New InvalidOperationException("Unable to setup the language direction because the file [" & cssFileName & "] does not exist.")
                End If

                ' In test mode only the target's write permission is checked; no file is copied.
                If testMode Then
                    If Not PageUtils.IsWriteAllowed(appCssCombinedFileName, False, False, "saved", False) Then
                        filesCanNotBeWritten.Add(appCssCombinedFileName)
                    End If
                Else

                    ' swappedImage holds the Boolean result of CopyFileConditionally, and the
                    ' placeholder rewrite below runs only when that result is True.
                    swappedImage = PageUtils.CopyFileConditionally(cssFileName, appCssCombinedFileName, (showWarnings = False), showWarnings)

                    ' If we are copying the rtl css file to be used then
                    ' we need to replace the style name with the new style name for SharePoint themes.
                    If swappedImage AndAlso SharedUtils.IsSharePointTheme(appTheme) Then
                        tempContents = CommonUtils.ReadTextFile(appCssCombinedFileName)
                        ' The file is rewritten only when the placeholder is present, so
                        ' stylesheets without "{ProjectTemplate}" are left as copied.
                        If tempContents.IndexOf("{ProjectTemplate}") >= 0 Then
                            tempContents = tempContents.Replace("{ProjectTemplate}", appName)
                            SharedUtils.WriteTextFile(appCssCombinedFileName, tempContents, False, True, "UTF8")
                            CacheUtils.RemoveFile(appCssCombinedFileName)
                        End If
                    End If
                End If
            Next

            ' When a menu thumbnail cannot be switched, the plain ".gif" target is listed, which
            ' matches how every other image failure is reported.
            If Not SwitchThemeSpecificImages(sourceDir & "\HorizontalMultiLevelMenu.rtl.gif", sourceDir & "\HorizontalMultiLevelMenu.gif", testMode, showWarnings) Then
                filesCanNotBeWritten.Add(sourceDir & "\HorizontalMultiLevelMenu.gif")
            End If
            If Not SwitchThemeSpecificImages(sourceDir & "\VerticalMultiLevelMenu.rtl.gif", sourceDir & "\VerticalMultiLevelMenu.gif", testMode, showWarnings) Then
                filesCanNotBeWritten.Add(sourceDir & "\VerticalMultiLevelMenu.gif")
            End If

            ' From here on, the images come from the generated application's Images folder rather
            ' than from the theme folder.
            sourceDir = appDir & "\Images"

            ' Each pair copies the ".rtl" variant over the base name the pages use.
            ' SwitchThemeSpecificImages reports success without copying when either file is
            ' missing, so a theme that lacks a variant is not listed as a failure.
            sourcePath = sourceDir & "\ButtonBarEdgeR.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarEdgeL.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarFirst.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarFirst.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarPrevious.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarPrevious.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarNext.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarNext.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarLast.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarLast.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarFirstOver.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarFirstOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarPreviousOver.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarPreviousOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarNextOver.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarNextOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarLastOver.rtl.gif"
            targetFileName = sourceDir & "\ButtonBarLastOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' The divider images have no ".rtl" variants. Here the background image goes to
            ' DividerL and the divider image to DividerR, while the left-to-right branch assigns
            ' them the other way round, so the visible divider moves to the opposite side.
            sourcePath = sourceDir & "\ButtonBarBackground.gif"
            targetFileName = sourceDir & "\ButtonBarDividerL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarDivider.gif"
            targetFileName = sourceDir & "\ButtonBarDividerR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\menuEdgeL.rtl.gif"
            targetFileName = sourceDir & "\menuEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\menuEdgeR.rtl.gif"
            targetFileName = sourceDir & "\menuEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\paginationRowEdgeL.rtl.gif"
            targetFileName = sourceDir & "\paginationRowEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\paginationRowEdgeR.rtl.gif"
            targetFileName = sourceDir & "\paginationRowEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\signInBarL.rtl.gif"
            targetFileName = sourceDir & "\signInBarL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\signInBarR.rtl.gif"
            targetFileName = sourceDir & "\signInBarR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' We don't want to change the MLMBullet image for Modern themes
            If Not SharedUtils.IsModernFamily() Then
                ' Both bullet images are switched only outside the Modern family; Modern themes
                ' keep whatever bullets they already have.
                sourcePath = sourceDir & "\MLMBullet1.rtl.gif"
                targetFileName = sourceDir & "\MLMBullet1.gif"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If

                sourcePath = sourceDir & "\MLMBullet2.rtl.gif"
                targetFileName = sourceDir & "\MLMBullet2.gif"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If
            End If

            ' The mobile buttons use ".png" variants but follow the same rule of copying over the
            ' base name as the ".gif" images.
            sourcePath = sourceDir & "\MobileButtonBack.rtl.png"
            targetFileName = sourceDir & "\MobileButtonBack.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonBL.rtl.png"
            targetFileName = sourceDir & "\MobileButtonBL.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonBR.rtl.png"
            targetFileName = sourceDir & "\MobileButtonBR.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonL.rtl.png"
            targetFileName = sourceDir & "\MobileButtonL.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonNext.rtl.png"
            targetFileName = sourceDir & "\MobileButtonNext.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonPrevious.rtl.png"
            targetFileName = sourceDir & "\MobileButtonPrevious.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonLast.rtl.png"
            targetFileName = sourceDir & "\MobileButtonLast.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonFirst.rtl.png"
            targetFileName = sourceDir & "\MobileButtonFirst.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonR.rtl.png"
            targetFileName = sourceDir & "\MobileButtonR.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonT.rtl.png"
            targetFileName = sourceDir & "\MobileButtonT.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' For Modern themes we have an additional Refine search button
            If SharedUtils.IsModernFamily() Then
                sourcePath = sourceDir & "\panelSearchButton.rtl.png"
                targetFileName = sourceDir & "\panelSearchButton.png"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If
            End If

            ' The position checks read dateHTML, the text as loaded from disk, not dateBuilder, so
            ' each check sees the original order even after the other pair has been swapped in the
            ' builder.
            If ArrowsExist Then
                ' Swaps only when the left arrow appears before the right arrow, which makes
                ' repeated runs stable. With left at 120 and right at 300 the names are swapped;
                ' on the next run left is at 300 and right at 120, so nothing changes. IndexOf
                ' returns -1 for a missing name, which counts as earliest.
                If dateHTML.IndexOf(leftArrow, StringComparison.InvariantCulture) < dateHTML.IndexOf(rightArrow, StringComparison.InvariantCulture) Then
                    dateBuilder.Replace(leftArrow, ReplaceString)
                    dateBuilder.Replace(rightArrow, leftArrow)
                    dateBuilder.Replace(ReplaceString, rightArrow)
                End If
                ' Runs the same test for the arrows without heads. The two pairs are checked
                ' independently, so one pair can be swapped while the other is already in the
                ' wanted order.
                If dateHTML.IndexOf(leftArrowNoHead, StringComparison.InvariantCulture) < dateHTML.IndexOf(rightArrowNoHead, StringComparison.InvariantCulture) Then
                    dateBuilder.Replace(leftArrowNoHead, ReplaceString)
                    dateBuilder.Replace(rightArrowNoHead, leftArrowNoHead)
                    dateBuilder.Replace(ReplaceString, rightArrowNoHead)
                End If
            End If
        Else
            ' Follows the right-to-left branch, using ".LeftToRight.css" sources; the same throw,
            ' test-mode check and placeholder rewrite apply for each color.
            For Each color In themeColors
                cssFileName = SharedUtils.GetDesignThemesPath(color, "BaseStyles.LeftToRight.css")
                If isCameleonTheme Then
                    cssFileName = SharedUtils.GetDesignThemesPath(appTheme, "") & "\Variations\" & color & "\BaseStyles.LeftToRight.css"
                End If
                appCssCombinedFileName = Path.Combine(SharedUtils.GetApplicationCurrentStyleDirectory(color, False), "BaseStyles.css")

                If Not File.Exists(cssFileName) And Not testMode Then
                    Throw New InvalidOperationException("Unable to setup the language direction because the file [" & cssFileName & "] does not exist.")
                End If

                If testMode Then
                    If Not PageUtils.IsWriteAllowed(appCssCombinedFileName, False, False, "saved", False) Then
                        filesCanNotBeWritten.Add(appCssCombinedFileName)
                    End If
                Else

                    swappedImage = PageUtils.CopyFileConditionally(cssFileName, appCssCombinedFileName, (showWarnings = False), showWarnings)

                    ' If we are copying the ltr css file to be used then
                    ' we need to replace the style name with the new style name for SharePoint themes.
                    If swappedImage AndAlso SharedUtils.IsSharePointTheme(appTheme) Then
                        tempContents = CommonUtils.ReadTextFile(appCssCombinedFileName)
                        If tempContents.IndexOf("{ProjectTemplate}") >= 0 Then
                            tempContents = tempContents.Replace("{ProjectTemplate}", appName)
                            SharedUtils.WriteTextFile(appCssCombinedFileName, tempContents, False, True, "UTF8")
                            CacheUtils.RemoveFile(appCssCombinedFileName)
                        End If
                    End If
                End If
            Next

            ' The menu thumbnails take their ".ltr" variants, still from the theme folder, before
            ' sourceDir moves to appDir\Images.
            If Not SwitchThemeSpecificImages(sourceDir & "\HorizontalMultiLevelMenu.ltr.gif", sourceDir & "\HorizontalMultiLevelMenu.gif", testMode, showWarnings) Then
                filesCanNotBeWritten.Add(sourceDir & "\HorizontalMultiLevelMenu.gif")
            End If
            If Not SwitchThemeSpecificImages(sourceDir & "\VerticalMultiLevelMenu.ltr.gif", sourceDir & "\VerticalMultiLevelMenu.gif", testMode, showWarnings) Then
                filesCanNotBeWritten.Add(sourceDir & "\VerticalMultiLevelMenu.gif")
            End If

            ' As in the other branch, the remaining images are taken from the application's Images
            ' folder.
            sourceDir = appDir & "\Images"

            sourcePath = sourceDir & "\ButtonBarEdgeR.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarEdgeL.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarFirst.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarFirst.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarPrevious.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarPrevious.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarNext.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarNext.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarLast.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarLast.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarFirstOver.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarFirstOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarPreviousOver.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarPreviousOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarNextOver.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarNextOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarLastOver.ltr.gif"
            targetFileName = sourceDir & "\ButtonBarLastOver.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' The divider assignments are reversed relative to the right-to-left branch: the
            ' background image goes to DividerR and the divider image to DividerL.
            sourcePath = sourceDir & "\ButtonBarBackground.gif"
            targetFileName = sourceDir & "\ButtonBarDividerR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\ButtonBarDivider.gif"
            targetFileName = sourceDir & "\ButtonBarDividerL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\menuEdgeL.ltr.gif"
            targetFileName = sourceDir & "\menuEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\menuEdgeR.ltr.gif"
            targetFileName = sourceDir & "\menuEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\paginationRowEdgeL.ltr.gif"
            targetFileName = sourceDir & "\paginationRowEdgeL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\paginationRowEdgeR.ltr.gif"
            targetFileName = sourceDir & "\paginationRowEdgeR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\signInBarL.ltr.gif"
            targetFileName = sourceDir & "\signInBarL.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\signInBarR.ltr.gif"
            targetFileName = sourceDir & "\signInBarR.gif"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' We don't want to change the MLMBullet image for Modern themes
            If Not SharedUtils.IsModernFamily() Then
                ' The bullets are handled in the opposite order from the right-to-left branch;
                ' each pair is independent, so the order does not change the result.
                sourcePath = sourceDir & "\MLMBullet2.ltr.gif"
                targetFileName = sourceDir & "\MLMBullet2.gif"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If

                sourcePath = sourceDir & "\MLMBullet1.ltr.gif"
                targetFileName = sourceDir & "\MLMBullet1.gif"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If
            End If

            ' Mobile ".ltr.png" variants are copied over their base names in the same way as the
            ' right-to-left set.
            sourcePath = sourceDir & "\MobileButtonBack.ltr.png"
            targetFileName = sourceDir & "\MobileButtonBack.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonBL.ltr.png"
            targetFileName = sourceDir & "\MobileButtonBL.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonBR.ltr.png"
            targetFileName = sourceDir & "\MobileButtonBR.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonL.ltr.png"
            targetFileName = sourceDir & "\MobileButtonL.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonNext.ltr.png"
            targetFileName = sourceDir & "\MobileButtonNext.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonPrevious.ltr.png"
            targetFileName = sourceDir & "\MobileButtonPrevious.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonLast.ltr.png"
            targetFileName = sourceDir & "\MobileButtonLast.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonFirst.ltr.png"
            targetFileName = sourceDir & "\MobileButtonFirst.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonR.ltr.png"
            targetFileName = sourceDir & "\MobileButtonR.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            sourcePath = sourceDir & "\MobileButtonT.ltr.png"
            targetFileName = sourceDir & "\MobileButtonT.png"
            If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                filesCanNotBeWritten.Add(targetFileName)
            End If

            ' For Modern themes we have an additional Refine search button
            If SharedUtils.IsModernFamily() Then
                sourcePath = sourceDir & "\panelSearchButton.ltr.png"
                targetFileName = sourceDir & "\panelSearchButton.png"
                If Not SwitchThemeSpecificImages(sourcePath, targetFileName, testMode, showWarnings) Then
                    filesCanNotBeWritten.Add(targetFileName)
                End If
            End If

            If ArrowsExist Then
                ' The comparison is reversed: the swap happens only when the left arrow currently
                ' appears after the right arrow, which restores left before right. Left at 300 and
                ' right at 120 gives a swap; left at 120 and right at 300 leaves the text alone.
                If dateHTML.IndexOf(leftArrow, StringComparison.InvariantCulture) > dateHTML.IndexOf(rightArrow, StringComparison.InvariantCulture) Then
                    dateBuilder.Replace(leftArrow, ReplaceString)
                    dateBuilder.Replace(rightArrow, leftArrow)
                    dateBuilder.Replace(ReplaceString, rightArrow)
                End If
                ' Applies the same reversed test to the arrows without heads, independently of the
                ' pair above.
                If dateHTML.IndexOf(leftArrowNoHead) > dateHTML.IndexOf(rightArrowNoHead, StringComparison.InvariantCulture) Then
                    dateBuilder.Replace(leftArrowNoHead, ReplaceString)
                    dateBuilder.Replace(rightArrowNoHead, leftArrowNoHead)
                    dateBuilder.Replace(ReplaceString, rightArrowNoHead)
                End If
            End If
        End If
        'change the arrow in the dateselector
        If ArrowsExist AndAlso Not PageUtils.AreFileAndStringIdentical(themeLocation, dateBuilder.ToString()) Then
            ' Reached only when the swapped text differs from the file on disk, so a second run
            ' for the same direction writes nothing. In test mode the page is only reported if it
            ' cannot be written.
            If testMode Then
                If Not PageUtils.IsWriteAllowed(themeLocation, False, False, "saved", False) Then
                    filesCanNotBeWritten.Add(themeLocation)
                End If
            Else
                ' Outside test mode, a page that may not be written is skipped here and is not
                ' added to the returned list.
                If PageUtils.IsWriteAllowed(themeLocation, (showWarnings = False), showWarnings, "saved", False) Then
                    SharedUtils.WriteTextFile(themeLocation, dateBuilder.ToString(), False, True, "UTF8")
                End If
            End If
        End If
        ' Outside test mode, entries come only from SwitchThemeSpecificImages calls that returned
        ' False; the stylesheet copies and the date selector write never add to the list there.
        Return filesCanNotBeWritten
    End Function


    ''' <summary>
    ''' Copies one direction-specific image over its base name. It returns True when either file is
    ''' missing, because nothing needs switching. In test mode it returns False only when the
    ''' destination may not be written; otherwise it returns the result of CopyFileConditionally,
    ''' which the caller treats as success or failure.
    ''' </summary>
    Private Shared Function SwitchThemeSpecificImages(ByVal sourceImage As String, ByVal destinationImage As String, Optional ByVal testMode As Boolean = False, Optional ByVal showWarnings As Boolean = False) As Boolean
        ' Both files must exist. A theme without the variant, or an application without the base
        ' image, is skipped and counted as success.
        If File.Exists(sourceImage) AndAlso File.Exists(destinationImage) Then
            If testMode Then
                If Not PageUtils.IsWriteAllowed(destinationImage, False, False, "saved", False) Then
                    Return False
                End If
            Else

                Return PageUtils.CopyFileConditionally(sourceImage, destinationImage, (showWarnings = False), showWarnings)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Decides a theme's direction by looking for "direction: rtl;" near the start of its
    ''' BaseStyles.css. It returns False for a null or blank name, a missing file, empty content, or
    ''' text that does not contain the declaration.
    ''' </summary>
    Friend Shared Function IsRightToLeftTheme(ByVal themeName As String) As Boolean
        If themeName Is Nothing OrElse themeName.Trim() = "" Then
            Return False
        End If

        Dim theFile As String = ""
        ' Reads the theme's own BaseStyles.css under the design themes path, not any application's
        ' copy of it.
        theFile = SharedUtils.GetDesignThemesPath(themeName, "BaseStyles.css")

        If Not File.Exists(theFile) Then
            Return False
        End If

        Dim temp As String = CommonUtils.ReadTextFile(theFile)
        ' Only the first 100 characters are searched, so the declaration must sit near the top:
        ' "body { direction: rtl; }" at the start gives True, while the same text starting at
        ' position 150 gives False.
        If temp IsNot Nothing AndAlso temp.Length > 100 Then
            temp = temp.Substring(0, 100)
        End If
        If temp Is Nothing OrElse temp.Trim() = "" Then
            Return False
        End If
        ' Both sides are uppercased, which makes the match case-insensitive, but the spacing must
        ' match exactly: "DIRECTION: RTL;" matches, while "direction:rtl;" does not.
        If StringUtils.InvariantUCase(temp).IndexOf(StringUtils.InvariantUCase("direction: rtl;"), StringComparison.InvariantCulture) >= 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Example: "Conn1" and "Orders" become "Conn1&lt;LANRODEX_UNIQUE_CONNECTION_TABLE&gt;Orders".
    ''' SplitConnectionTable turns this back into the two names.
    ''' </summary>
    Friend Shared Function JoinConnectionTable(ByVal connectionNAme As String, ByVal tableName As String) As String
        ' SplitConnectionTable recovers exactly the two names only if neither name contains the
        ' separator; a name containing it would split into more than two parts.
        Return connectionNAme + UniqueConnectionTable + tableName
    End Function

    ''' <summary>
    ''' Returns the pieces between separators; a string without the separator comes back as a
    ''' one-element array holding the whole string.
    ''' </summary>
    Friend Shared Function SplitConnectionTable(ByVal connectionTable As String) As String()
        Return Split(connectionTable, UniqueConnectionTable)
    End Function

End Class

End Namespace
