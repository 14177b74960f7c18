' Does the host's part for the SharePoint feature: SharePoint activates a feature on a web application
' by building the feature properties and calling the receiver's FeatureActivated.
' Usage: SPForDesignerHost <web application folder> <feature display name, e.g. MyApp_Deploy>
Imports Microsoft.SharePoint
Imports Microsoft.SharePoint.Administration

Public Module SPHost

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: SPForDesignerHost <web application folder> <feature display name>")
            Return 2
        End If
        Try
            Activate(args(0), args(1))
            Console.WriteLine("Feature " & args(1) & " activated on " & args(0))
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>Activates the feature on a web application of the farm's content service served from folder.</summary>
    Public Sub Activate(ByVal folder As String, ByVal featureName As String)
        Dim webApp As New SPWebApplication(SPWebService.ContentService, folder)
        Try
            Dim feature As New SPFeature(New SPFeatureDefinition(featureName), webApp)
            webApp.Features.Add(feature)
            Dim receiver As New SPForDesigner.FinishDesignerDeployment()
            receiver.FeatureActivated(New SPFeatureReceiverProperties(feature))
        Finally
            SPWebService.ContentService.WebApplications.Remove(webApp)
        End Try
    End Sub

End Module
