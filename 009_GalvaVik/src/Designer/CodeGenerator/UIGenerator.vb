' Runs code generation for one component definition and returns the problems as a list instead of
' throwing from the generation step. GeneratePageOrComponent loads the definition from
' ComponentDefinitionCache, resolves its layout path and asks the cached ImlComponent to create
' the panel files. Layout parse errors are flattened into a single readable string.
' NumberOfFilesToGenerateForComponent asks the same cached layout component how many panel files
' are due.
Option Strict On
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic

Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator
Imports SharedUtils
Imports GalvaVik.Designer.Cdf

Imports BaseClasses.Web

Namespace Designer.CodeGenerator
#Region "UIGenerator"


    ''' <summary>
    ''' This will generate all controls and panels thereby take in CDF path as input and go to Layout Path and generate the Panel
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class UIGenerator
        ''' <summary>
        ''' Templates with ${ComponentName} and ${ComponentType} placeholders. With Grid1 and Button
        ''' filled in, the first reads Protected WithEvents V_Grid1 As
        ''' BaseClasses.Web.UI.WebControls.Button, and the second wraps V_Grid1 in a read-only
        ''' property named P_Grid1.
        ''' </summary>
        Private Const controlVariableDeclTemplate As String _
        = "Protected WithEvents V_${ComponentName} As BaseClasses.Web.UI.WebControls.${ComponentType}" & vbCrLf

        Private Const controlPropertyDefnTemplate As String _
        = "Public ReadOnly Property P_${ComponentName}() As BaseClasses.Web.UI.WebControls.${ComponentType}" & vbCrLf _
        & "    Get" & vbCrLf _
        & "        Return Me.V_${ComponentName}" & vbCrLf _
        & "    End Get" & vbCrLf _
        & "End Property" & vbCrLf _
        & vbCrLf

        ''' <summary>
        ''' This will recursively process all nested components from cdf
        ''' </summary>
        ''' <param name="cdfPath"></param>
        ''' <param name="codeBehindGenerator"></param>
        ''' <remarks></remarks>
        Friend Shared Function GeneratePageOrComponent(ByVal cdfPath As String, ByVal regenerateFilesOlderThan As Date, _
                                  ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, _
                                  ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) As System.Collections.IList
            ' ProcessPageCreation treats every string added to this list as an error and throws
            ' it; an empty list means success.
            Dim warnErrorMessages As System.Collections.IList = New ArrayList
            ' The lookups before the Try have no guard, so a missing or unreadable CDF throws to
            ' the caller instead of becoming a message.
            Dim componentDefinition As ComponentDefinition = ComponentDefinitionCache.GetComponentDefinition(cdfPath, False)
            Dim imlFilePath As String = GetApplicationPath(componentDefinition.GetSelfAttribute("Layout", Nothing), "", "")
            imlFilePath = FileManager.GetLayoutFilePath(imlFilePath, False)
            Dim panelFilesBaseDir As String = GetApplicationPath(componentDefinition.GetSelfAttribute("GenerateDirectory", Nothing), "", "")

            ' debug
            Dim xsltCheck As Boolean = Directory.Exists(panelFilesBaseDir)

            Try
                ' Definitions older than version 6.2.0 return an empty list, which callers treat
                ' as a successful build with nothing generated.
                If componentDefinition.GetVersion < New Version(6, 2, 0) Then
                    Return warnErrorMessages
                End If
                ' When CreatePanelFiles succeeds, its own list replaces the empty one. When it
                ' throws, the Catch blocks below add to the original list.
                Dim layoutComponent As ImlComponent = CType(ImlComponentCache.GetImlComponent(componentDefinition, False), ImlComponent)

                'Generate the panel files.
                warnErrorMessages = layoutComponent.CreatePanelFiles(regenerateFilesOlderThan, codeBehindGenerator, messageDelegate, incrementDelegate)
            Catch imlEx As ImlParser.ImlParseException
                Try
                    Dim imlMessages As System.Collections.IList = imlEx.GetErrorOrWarnMessages()
                    Dim outMsg As String = "Error parsing layout file " & imlFilePath & ". Details = "
                    Dim messageString As String = ""
                    Dim errCounter As Integer = 0
                    For Each errMsg As Object In imlMessages
                        If Not IsNothing(errMsg) Then
                            If TypeOf (errMsg) Is ImlParser.ImlParseMessage Then
                                Dim errorMsg As ImlParser.ImlParseMessage = CType(errMsg, ImlParser.ImlParseMessage)
                                If IsNothing(errorMsg.token) Then
                                    messageString = messageString & String.Format("Error {0}: {1}.  ", errCounter, errorMsg.rawErrorMessage)
                                Else
                                    messageString = messageString & String.Format("Error {0} at line {2} column {3}: {1}.  ", errCounter, errorMsg.rawErrorMessage, errorMsg.token.beginLine, errorMsg.token.beginColumn)
                                End If
                            Else
                                messageString = messageString & String.Format("Error {0}: {1}.  ", errCounter, errMsg.ToString())
                            End If
                        End If
                        errCounter = errCounter + 1
                    Next
                    outMsg = outMsg & messageString & ". Please correct the file."
                    warnErrorMessages.Add(outMsg)
                Catch ex As Exception
                    CommonUtils.LogException(ex, "Failed to handle ImlParseException.", "UIGenerator.GeneratePageOrComponent", System.Diagnostics.EventLogEntryType.Error)
                    Dim outMsg As String = "Error parsing layout file " & imlFilePath & ". Please correct the file."
                    warnErrorMessages.Add(outMsg)
                End Try
            Catch ex As Exception
                ' Any other exception adds only its message text.
                warnErrorMessages.Add(ex.Message)
            End Try
            Return warnErrorMessages
        End Function

        ''' <summary>
        ''' This will recursively process all nested components from cdf
        ''' </summary>
        ''' <param name="cdfPath"></param>
        ''' <remarks></remarks>
        Friend Shared Function NumberOfFilesToGenerateForComponent(ByVal cdfPath As String, ByVal regenerateFilesOlderThan As Date) As Integer
            ' An exception from the layout lookup or from the count returns 0; only the definition
            ' lookup on this line can still throw.
            Dim componentDefinition As ComponentDefinition = ComponentDefinitionCache.GetComponentDefinition(cdfPath, False)

            Try
                Dim layoutComponent As ImlComponent = CType(ImlComponentCache.GetImlComponent(componentDefinition, False), ImlComponent)
                Return layoutComponent.NumberOfPanelFilesToGenerate(regenerateFilesOlderThan)
            Catch ex As Exception
            End Try
            Return 0
        End Function

    End Class

#End Region

End Namespace
