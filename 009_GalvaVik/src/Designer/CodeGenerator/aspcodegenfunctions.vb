' Supplies code-generation helpers that turn designer markup into ASP output for one component at
' a time. The constructor stores itself, the ImlComponent and the component definition in shared
' fields, so Instance, ImlComp and CompDef reflect the most recently constructed object, and every
' helper depends on that construction having happened. Repeater begin and end tags come from a
' fresh table repeater rendered against CompDef. Prolog and epilog text is expanded, joined by a
' divider, converted in one pass, optionally stripped of Content tags, then split back into the
' two parts that GetProlog and GetEpilog hand out.
#Region " IMPORTS "

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

#End Region


Namespace Designer.CodeGenerator


    ''' <summary>
    ''' a singlton class that provides all ASP functions as needed for 
    '''      codegeneration that are required in the IML
    ''' </summary>
    ''' <remarks></remarks>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class ASPCodeGenFunctions


        ''' <summary>
        ''' Returns Nothing until an object has been constructed; each later construction replaces
        ''' it.
        ''' </summary>
        Public Shared ReadOnly Property Instance() As ASPCodeGenFunctions
            Get
                Return _instance
            End Get
        End Property

        Private Shared ReadOnly Property ImlComp() As ImlComponent
            Get
                Return _instance_ImlComp
            End Get
        End Property

        Private Shared _instance As ASPCodeGenFunctions
        Private Shared _instance_ImlComp As ImlComponent
        Private Shared _compDef As Cdf.ComponentDefinition

        ''' <summary>
        ''' Placed between prolog and epilog so both convert in a single GENToASPConverter call and
        ''' can be split afterwards; if either text already contains this marker, the split lands at
        ''' the wrong place.
        ''' </summary>
        Public Const PrologEpilogDivider As String = "{LANRODEX_PROLOG_EPILOG_DIVIDER}"

        Public Shared ReadOnly Property CompDef() As Cdf.ComponentDefinition
            Get
                Return _compDef
            End Get
        End Property

        ''' <summary>
        ''' Writes shared state, not per-object state: creating a second object repoints Instance,
        ''' ImlComp and CompDef for every caller, while the prolog and epilog results stay on each
        ''' object.
        ''' </summary>
        Friend Sub New(ByVal instance_ImlComp As ImlComponent, ByVal compdef As Cdf.ComponentDefinition)
            ASPCodeGenFunctions._instance_ImlComp = instance_ImlComp
            ASPCodeGenFunctions._instance = Me
            _compDef = compdef
        End Sub

        ''' <summary>
        ''' When no ImlComponent has been supplied the If is skipped and the function returns
        ''' Nothing, the VB default for a String result.
        ''' </summary>
        Public Function ProcessGenTags(ByVal rawTags As String) As String
            If Not ImlComp Is Nothing Then
                Dim processedasptags As String = ImlComp.GENToASPConverter(rawTags)
                Return processedasptags
            End If
        End Function

        Public Function GenRepeaterBeginTag(ByVal ComponentName As String, Optional generateRecordControl As Boolean = True) As String
            ' A new repeater is built on every call, so begin and end tags share no state; both
            ' derive the repeater name with GetRepeaterName from the same ComponentName.
            Dim tableRepeater As ImlTableRepeaterComponent = New ImlTableRepeaterComponent(ComponentName, ImlComponent.GetRepeaterName(ComponentName))
            tableRepeater.InitializeState(Nothing, CompDef)

            tableRepeater.RenderPredecessor(Nothing, generateRecordControl)

            Return tableRepeater.GetUIWriterString()
        End Function

        Public Function GetPassthroughAttribute(ComponentName As String, attributeName As String) As String
            ' A missing compositor or a missing attribute both yield "", so callers can test for
            ' an empty string in those cases.
            If _compDef.IsCompositorExisting(ComponentName) Then
                If _compDef.IsCompositorPassThroughAttributeExisting(ComponentName, attributeName) Then
                    Return _compDef.GetCompositorPassthroughAttribute(ComponentName, attributeName)
                End If
            End If
            Return ""
        End Function

        Public Function GenRepeaterEndTag(ByVal ComponentName As String, Optional generateRecordControl As Boolean = True) As String
            Dim tableRepeater As ImlTableRepeaterComponent = New ImlTableRepeaterComponent(ComponentName, ImlComponent.GetRepeaterName(ComponentName))
            tableRepeater.InitializeState(Nothing, CompDef)

            tableRepeater.RenderSuccessor(generateRecordControl)
            Return tableRepeater.GetUIWriterString()
        End Function

        Public Function ProcessProlog(ByVal rawTags As String) As String
            ' The placeholder is replaced only when present, with setRTL() for a right-to-left
            ' application theme and clearRTL() otherwise; Contains and Replace are case-sensitive,
            ' so a differently cased placeholder stays in the text.
            If rawTags.Contains("{ScriptDirectionTemplate}") Then
                If SharedUtils.IsAppThemeRightToLeft(SharedUtils.GetApplicationDirectory(), Nothing) Then
                    rawTags = rawTags.Replace("{ScriptDirectionTemplate}", "setRTL()")
                Else
                    rawTags = rawTags.Replace("{ScriptDirectionTemplate}", "clearRTL()")
                End If
            End If
            Return rawTags
        End Function

        ''' <summary>
        ''' Passes the epilog through unchanged; it is the epilog-side hook that
        ''' ProcessPrologAndEpilog calls.
        ''' </summary>
        Public Function ProcessEpilog(ByVal rawTags As String) As String
            Return rawTags
        End Function

        Private PrologProcessedTag As String = ""
        Private EpilogProcessedTag As String = ""
        Public Sub ProcessPrologAndEpilog(ByVal prologRawTags As String, ByVal epilogRawTags As String)
            ' Resets both results first, so a call whose converted text lacks the divider leaves
            ' empty strings rather than the previous call's output.
            PrologProcessedTag = ""
            EpilogProcessedTag = ""
            Dim processedasptags As String

            ' Joining before conversion means GENToASPConverter sees one text; for example, prolog
            ' "P" and epilog "E" become "P", the divider, then "E".
            Dim prologAndEpilogRawTags As String = ProcessProlog(prologRawTags) & ASPCodeGenFunctions.PrologEpilogDivider & ProcessEpilog(epilogRawTags)
            processedasptags = ProcessGenTags(prologAndEpilogRawTags)

            If Not CompDef Is Nothing Then
                ' Content tags are removed only when the definition has a Type other than Page and
                ' is not a Master with SubType SharePointNested; with no CompDef or no Type
                ' attribute, the converted text is kept as is.
                If CompDef.IsSelfAttributeExisting("Type") AndAlso Not CompDef.GetSelfAttribute("Type", Nothing).Equals("Page") Then
                    If Not (CompDef.GetSelfAttribute("Type", Nothing).Equals("Master") AndAlso CompDef.IsSelfAttributeExisting("SubType") AndAlso CompDef.GetSelfAttribute("SubType", Nothing).Equals("SharePointNested")) Then
                        Dim aspxParser As Parser.ASPXParser = New Parser.ASPXParser()
                        aspxParser.Parse(processedasptags)
                        Dim contentTags As ArrayList = aspxParser.GetTagByName("Content")
                        If contentTags IsNot Nothing AndAlso contentTags.Count > 0 Then
                            For Each contentTag As Parser.Tag In contentTags
                                ' Unwraps each Content tag and keeps its children in place, so the
                                ' body lands directly in the surrounding markup.
                                aspxParser.RemoveTagAndMoveChildrenUp(contentTag)
                            Next
                            ' Re-serialises only when at least one Content tag was found;
                            ' otherwise the converted text is left untouched.
                            processedasptags = aspxParser.ConvertToString()
                        End If
                    End If
                End If
            End If

            ' Splits at the first divider. Example: "A{LANRODEX_PROLOG_EPILOG_DIVIDER}B" gives i = 1,
            ' prolog "A", and epilog from index 1 + 27 = 28, "B". If the result is Nothing or has
            ' no divider, both parts stay "" from the reset above.
            If Not processedasptags Is Nothing AndAlso processedasptags.Contains(ASPCodeGenFunctions.PrologEpilogDivider) Then
                Dim i As Integer = processedasptags.IndexOf(ASPCodeGenFunctions.PrologEpilogDivider, StringComparison.OrdinalIgnoreCase)
                PrologProcessedTag = processedasptags.Substring(0, i)
                EpilogProcessedTag = processedasptags.Substring(i + ASPCodeGenFunctions.PrologEpilogDivider.Length)
            End If

        End Sub

        ''' <summary>
        ''' Returns the prolog from the latest ProcessPrologAndEpilog call on this object, or ""
        ''' before any call.
        ''' </summary>
        Public Function GetProlog() As String
            Return PrologProcessedTag
        End Function

        Public Function GetEpilog() As String
            Return EpilogProcessedTag
        End Function


    End Class


End Namespace
