' Swaps placeholder text in the menu master pages for a GEN:MENU tag and points that menu's Layout
' at the configured default menu control, choosing which file to edit from the device size and
' menu style. ReplaceMenuGoesHere reads the target XML and writes it back only when the text
' changed and a write is allowed. It then reloads the file as a ComponentDefinition, sets the
' attribute and prints the file again only if the result differs. The two ByRef flags tell the
' caller which master should lose its menu. Two GetIECompatibilityString overloads map a framework
' version or a "VSxxxx" name to an IE compatibility value.
Imports System.IO

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Utils

Namespace Designer
Partial Class ApplicationFunctions
#Region "Various"

    'Specifically for the new home page being added using DW
    Friend Shared Sub ReplaceMenuGoesHere(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal currDefaultMenu As String, _
            ByRef removeMenuFromHorizMaster As Boolean, ByRef removeMenuFromVertMaster As Boolean, _
            ByVal appPath As String, _
            Optional ByVal filename As String = "")

        Dim horizMasterPage As String
        Dim horizontalMaster As String = Path.Combine(appPath, "Master Pages\HorizontalMenu.xml")
        Dim verticalMaster As String = Path.Combine(appPath, "Master Pages\VerticalMenu.xml")
        Dim MenuPanelFile As String = Path.Combine(appPath, "Menu Panels\StartMobile.xml")

        ' Large keeps the vertical and horizontal masters; Small points both paths at the mobile
        ' menu panel, so either branch edits that one file.
        Dim masterPage As String = verticalMaster 'Default is to replace the menu name in the vertical master as it is used by standard and mobile devices
        horizMasterPage = horizontalMaster

        'To properly search and replace we have to modify the master pages
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Large
                'Do nothing because this is the default set above
            Case Constants.DeviceSizeEnum.Small
                masterPage = MenuPanelFile
                horizMasterPage = MenuPanelFile
        End Select

        ' If the current default menu file is absent, no page is touched and both flags are set to
        ' true.
        If IO.File.Exists(currDefaultMenu) Then
            Dim isVerticalMenu As Boolean = False
            If (StringUtils.InvariantUCase(PageUtils.GetMenuStyle(deviceSize)).Equals("VERTICAL")) Then
                isVerticalMenu = True
            End If
            ' Small devices always take the vertical branch, whatever menu style is configured.
            If Constants.DeviceSizeEnum.Small = deviceSize Then
                isVerticalMenu = True
            End If
            If isVerticalMenu Then
                ' An empty filename processes the page unconditionally; otherwise the page is
                ' processed only when filename equals its full path.
                If filename = "" OrElse filename = masterPage Then
                    If IO.File.Exists(masterPage) Then
                        Dim cmpDef As ComponentDefinition
                        Dim strBefore As String
                        Dim strNow As String = CommonUtils.ReadTextFile(masterPage)
                        strBefore = strNow
                        strNow = strNow.Replace("Vertical Menu goes here", "&amp;lt;GEN:MENU NAME=""MenuV""/&amp;gt;")
                        ' Writing only on a difference means a page that already holds the tag,
                        ' with no placeholder left, is not rewritten.
                        If String.CompareOrdinal(strBefore, strNow) <> 0 AndAlso DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(masterPage, False, True, "saved", False) Then

                            SharedUtils.WriteTextFile(masterPage, strNow, False, True, "UTF8")

                        End If

                        ' Built after the text write so it loads the page with the placeholder
                        ' already replaced.
                        cmpDef = New ComponentDefinition(masterPage)

                        If cmpDef.IsCompositorExisting("MenuV") Then
                            'set the layout attribute
                            Select Case deviceSize
                                Case Constants.DeviceSizeEnum.Large
                                    ' Layout is "..\" plus the configured location with ".xml"
                                    ' turned into ".ascx", e.g. "Menu Panels\Main.xml" gives
                                    ' "..\Menu Panels\Main.ascx".
                                    cmpDef.UpdateCompositorAttribute("MenuV", "Layout", "..\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Constants.DeviceSizeEnum.Large).Replace(".xml", ".ascx"))
                                Case Constants.DeviceSizeEnum.Small
                                    cmpDef.UpdateCompositorAttribute("MenuV", "Layout", "..\" & AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", Constants.DeviceSizeEnum.Large).Replace(".xml", ".ascx"))
                            End Select
                        End If

                        ' Comparing against the serialized definition leaves an unchanged file
                        ' untouched.
                        If Not PageUtils.AreFileAndStringIdentical(masterPage, cmpDef.ToStrXml) Then
                            cmpDef.PrintToFile(masterPage)
                        End If
                    End If

                End If
                ' Set once the vertical branch is taken, even when filename skipped the page or
                ' the file did not exist.
                removeMenuFromHorizMaster = True
            Else
                If filename = "" OrElse filename = horizMasterPage Then
                    If IO.File.Exists(horizMasterPage) Then
                        Dim strNow As String = CommonUtils.ReadTextFile(horizMasterPage)
                        Dim cmpDef As ComponentDefinition
                        Dim strBefore As String = strNow
                        strNow = strNow.Replace("Horizontal Menu goes here", "&amp;lt;GEN:MENU NAME=""Menu""/&amp;gt;")
                        If String.CompareOrdinal(strBefore, strNow) <> 0 AndAlso DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(horizMasterPage, False, True, "saved", False) Then

                            SharedUtils.WriteTextFile(horizMasterPage, strNow, False, True, "UTF8")

                        End If

                        cmpDef = New ComponentDefinition(horizMasterPage)

                        ' The horizontal page always takes DefaultMenuLocation, for any device
                        ' size reaching this branch.
                        cmpDef.UpdateCompositorAttribute("Menu", "Layout", "..\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Constants.DeviceSizeEnum.Large).Replace(".xml", ".ascx"))

                        If Not PageUtils.AreFileAndStringIdentical(horizMasterPage, cmpDef.ToStrXml) Then
                            cmpDef.PrintToFile(horizMasterPage)
                        End If
                    End If
                End If
                ' Mirrors the vertical branch: the vertical master's menu is flagged for removal
                ' whenever the horizontal style applies.
                removeMenuFromVertMaster = True
            End If
        Else
            removeMenuFromHorizMaster = True
            removeMenuFromVertMaster = True
        End If
    End Sub

    Friend Shared Function GetIECompatibilityString() As String
        ' Framework versions 1.0 through 4.0 get "7,8,9"; any other value gets "edge".
        Select Case AppInfoSettings.Current.GetFrameworkFromString()
            Case DesignerSettings.WhichFrameworkVersion.v1_0, _
                 DesignerSettings.WhichFrameworkVersion.v1_1, _
                 DesignerSettings.WhichFrameworkVersion.v2_0, _
                 DesignerSettings.WhichFrameworkVersion.v3_5, _
                 DesignerSettings.WhichFrameworkVersion.v4_0
                Return "7,8,9"
            Case Else
                Return "edge"
        End Select
    End Function

    Friend Shared Function GetIECompatibilityString(ByVal ffv As String) As String
        ' VS2002 through VS2010 give "9"; VS2012 and any unrecognised name, including an empty
        ' one, give "10".
        Select Case ffv
            Case "VS2012"
                Return "10"
            Case "VS2002", "VS2003", "VS2005", "VS2008", "VS2010"
                Return "9"
            Case Else
                Return "10"
        End Select
    End Function

#End Region

End Class

End Namespace
