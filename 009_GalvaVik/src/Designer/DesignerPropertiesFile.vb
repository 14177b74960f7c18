Imports System.IO

Namespace Designer
''' <summary>
''' Interface to MobileFormFactors.xml file AS OF Version 8.  
''' This file is obsolete as of Version 9.1 in favor of the newer designer.config setting 
''' the designerProperties section of the appSetting structure.  
''' </summary>
''' <remarks></remarks>
Public Module DesignerPropertiesFile

    ''' <summary>
    ''' Each form factor entry is split on the underscore. The first entry that enters the outer
    ''' Case returns from inside it, with either its second part or pDefault. pDefault is also
    ''' returned when no entry enters.
    ''' </summary>
    Public Function GetString(ByVal pOptionName As String, ByVal pDefault As String, _
    Optional ByVal pValueSet As String = "Value_SharedPrimary") As String

        ' CType of a one-character string to Char yields that character, here the underscore
        ' separator.
        Dim strOption As Char = CType("_", Char)

        ' during upgrade the option could not be found, so look in the other mobileFormFactor values 
        ' if they are consistent use them, otherwise, or if there are no values then, use the default
        Dim possibleValues As String() = MobileFormFactorCatalog.ReducedFormFactorNumberList
        ' we are going to look for the first value that matches the criteria and else return the default
        For Each value In possibleValues
            ' break apart the value list to see if the 
            Dim strArraySet As String() = value.Split(strOption)

            Select Case True
                Case strArraySet.Length > 1
                    Dim strOpValue As String = strArraySet(1)

                    ' Is This the Value we are looking for....
                    Select Case strOpValue
                    ' Ok drill down to the value
                        Case pOptionName
                            Return strArraySet(1)

                        Case Else
                            Return pDefault
                        End Select

            End Select

        Next

        Return pDefault

    End Function


End Module
End Namespace
