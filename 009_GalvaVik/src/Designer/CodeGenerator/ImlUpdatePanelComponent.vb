' Wraps child content in an asp UpdatePanel, preceded by an UpdateProgress overlay, when smooth
' panel update applies. Otherwise the children are written with no wrapper. RenderPrimaryTag
' writes the predecessor, then the current tag's full child markup, then the successor. Each of
' the two recomputes the shared flag, so the opening and closing wrappers are decided from the
' same CDF and settings. The flag and the postback list are Shared, so
' ShouldApplySmoothPanelUpdate reports the result of the last component rendered.
Imports GalvaVik.Designer.Cdf
Namespace Designer.CodeGenerator
Friend Class ImlUpdatePanelComponent
    Inherits ImlBaseComponent

    ''' <summary>
    ''' Shared by all instances and recreated by every constructor. It therefore holds only names
    ''' added since the most recent instance was built.
    ''' </summary>
    Private Shared postbackButtonList As ArrayList
    ''' <summary>
    ''' Holds the result of the last DetermineShouldApplySmoothPanelUpdate call made by any
    ''' instance.
    ''' </summary>
    Private Shared _ShouldApplySmoothPanelUpdate As Boolean = False

    Friend Sub New()
        MyBase.New()
        postbackButtonList = New ArrayList
        Me.BaseClassType = "UpdatePanel"
    End Sub
    '/// <summary>
    '/// Adds an id of a control which will fire the PostBack event.
    '/// </summary>
    '/// <param name="buttonName">Id of the control which will perform the PostBack.</param>
    Friend Shared Sub AddPostButtonButton(ByVal buttonName As String)
        ' Before any instance has been constructed, the list is Nothing and the name is dropped.
        If (Not IsNothing(postbackButtonList)) Then
            postbackButtonList.Add(buttonName)
        End If
    End Sub

    Friend Shared ReadOnly Property ShouldApplySmoothPanelUpdate() As Boolean
        Get
            Return _ShouldApplySmoothPanelUpdate
        End Get
    End Property

    ''' <summary>
    ''' Sets the flag True only when the Ajax feature is enabled, the CDF SmoothPanelUpdate property
    ''' is "true" in any case, and the app option for the master page's device size is on.
    ''' </summary>
    Private Sub DetermineShouldApplySmoothPanelUpdate()
        If (Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax)) Then
            _ShouldApplySmoothPanelUpdate = False
            Return
        End If

        Dim isAppOptionEnabled As Boolean
        Dim isCDFMasterpageOn As Boolean = False
        Dim smoothPanelEnabled As Boolean = False

        isAppOptionEnabled = False

        If (Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)) Then
            If (Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing).ToLower() = "true") Then
                isCDFMasterpageOn = True
            End If
        End If

        Dim layoutFile As String
        Dim masterLayout As String = ""
        layoutFile = Me.InstanceDefinition.GetMasterLayout()

        ' With no MasterLayout attribute, the app option is never read and stays False. Smooth
        ' update is then off even when the CDF asks for it.
        If Me.InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
            masterLayout = Me.InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
            masterLayout.Replace("/", "\")
            Dim mobile As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum
            Dim masterfile As String
            ' Removes the ../Master Pages/ prefix so the device size lookup gets the bare file
            ' name; for example, ../Master Pages/Site.master becomes Site.master.
            masterfile = masterLayout.Replace("../Master Pages/", "")
            mobile = GalvaVik.DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(masterfile, False)

            ' Small reads the mobile option path and Large reads the web path. Any other size
            ' leaves the option False, as does an option that GetOptionValue does not find.
            If (mobile = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                If AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large) IsNot Nothing Then
                    isAppOptionEnabled = AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", True)
                End If
            ElseIf (mobile = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large) Then
                If AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large) IsNot Nothing Then
                    isAppOptionEnabled = AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", True)
                End If
            End If
        End If

        ' If the CDF property is on then use the Application option value
        If (isCDFMasterpageOn) Then
            smoothPanelEnabled = isAppOptionEnabled
        Else
            smoothPanelEnabled = False
        End If

        _ShouldApplySmoothPanelUpdate = smoothPanelEnabled

    End Sub

    Protected Overrides Sub RenderPrimaryTag()

        RenderPredecessor()
        ' The child markup is written as is between the two wrappers, whether or not the wrappers
        ' are emitted.
        Me.uiWriter.WriteLine(Me.CurrentTag.GetFullChildTagsValue)

        RenderSuccessor()

    End Sub


    Protected Overrides Sub RenderUnboundControlTags()
        RenderChildTags()
    End Sub

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

        ' Recomputed here because the flag is Shared, and another component may have set it since
        ' this one last rendered.
        DetermineShouldApplySmoothPanelUpdate()

        If (ShouldApplySmoothPanelUpdate) Then

            'Add the UpdateProgress control
            Me.uiWriter.WriteBeginTag("asp:UpdateProgress")
            '<asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
            Me.uiWriter.WriteAttribute("runat", "server")
            ' The progress id is built from the panel's id; controlId Panel1 gives
            ' Panel1_UpdateProgress1. AssociatedUpdatePanelID names the panel written further
            ' down.
            Me.uiWriter.WriteAttribute("id", Me.controlId & "_UpdateProgress1")
            Me.uiWriter.WriteAttribute("AssociatedUpdatePanelID", Me.controlId)
            Me.uiWriter.WriteLine(">"c)
            uiWriter.Indent += 3

            Me.uiWriter.WriteBeginTag("ProgressTemplate")
            Me.uiWriter.WriteLine(">"c)
            uiWriter.Indent += 1

            ' An empty div with class ajaxUpdatePanel, then a positioned div holding the updating
            ' image from the relative path ../Images/updating.gif.
            Me.uiWriter.WriteLine("<div class=""ajaxUpdatePanel"">")
            Me.uiWriter.WriteEndTag("div")
            Me.uiWriter.WriteLine()

            Me.uiWriter.WriteLine("<div style=""position:absolute; padding:30px;"" class=""updatingContainer"">")
            uiWriter.Indent += 1

            Me.uiWriter.WriteBeginTag("img")
            Me.uiWriter.WriteAttribute("src", "../Images/updating.gif")
            Me.uiWriter.WriteAttribute("alt", "Updating")
            ' Writing "/" and then ">" makes the img tag self-closing.
            Me.uiWriter.Write("/")
            Me.uiWriter.WriteLine(">"c)

            uiWriter.Indent -= 1
            Me.uiWriter.WriteEndTag("div")
            Me.uiWriter.WriteLine()

            uiWriter.Indent -= 1
            Me.uiWriter.WriteEndTag("ProgressTemplate")
            Me.uiWriter.WriteLine()
            uiWriter.Indent -= 1

            Me.uiWriter.WriteEndTag("asp:UpdateProgress")
            Me.uiWriter.WriteLine()


            'Add the UpdatePanel control
            '<asp:UpdatePanel ID="UpdatePanel1" runat="server" UpdateMode="Conditional">
            Me.uiWriter.WriteLine("<asp:UpdatePanel runat=""server"" id=""" & Me.controlId & """ UpdateMode=""Conditional"">")

            uiWriter.Indent += 1
            ' ContentTemplate is left open here. RenderSuccessor closes it and the panel and takes
            ' back this Indent step.
            Me.uiWriter.WriteLine("<ContentTemplate>")

        End If

    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

        ' This must decide the same way RenderPredecessor did, or a closing tag would be written
        ' without its opening tag. With unchanged CDF and settings, the recomputation gives the
        ' same answer.
        DetermineShouldApplySmoothPanelUpdate()

        If (ShouldApplySmoothPanelUpdate) Then
            Me.uiWriter.WriteLine("</ContentTemplate>")
            uiWriter.Indent -= 1
            Me.uiWriter.WriteLine("</asp:UpdatePanel>")
        End If

    End Sub
End Class
End Namespace
