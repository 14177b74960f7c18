Imports System.Xml
Imports TSWizards
Imports GalvaVik.Designer

Namespace DesignerUI


    Partial Friend Class AAAAAG
        Inherits BaseStep

        ''' <summary>
        ''' Returns an empty list when the configuration has no connectionStrings node.
        ''' </summary>
        Friend Shared Function GetConfiguredConnections() As List(Of co)
            Dim configReader As New Aq
            Dim connectionStringsNode As XmlNode = configReader.a("connectionStrings")
            Dim connections As New List(Of co)
            If Not connectionStringsNode Is Nothing Then
                Dim cnode As XmlNode
                For Each cnode In connectionStringsNode.ChildNodes
                    ' The key passed to U is the whole element's markup, not one of its
                    ' attributes.
                    Dim szKey As String = cnode.OuterXml.ToString
                    Dim dataconnection As co
                    dataconnection = U(szKey)
                    ' Duplicates are judged by List.Contains, so entries that are equal by Equals
                    ' are kept once, in first-seen order.
                    If Not dataconnection Is Nothing AndAlso Not connections.Contains(dataconnection) Then
                        connections.Add(dataconnection)
                    End If
                Next
            End If
            Return connections
        End Function
    End Class

    Partial Friend Class AAAAAQ
        Inherits AAAAAP

        ''' <summary>
        ''' Returns the shared list reference, so every caller sees the same instance.
        ''' </summary>
        Friend Shared ReadOnly Property Entries() As List(Of ct)
            Get
                Return emq
            End Get
        End Property

        Private Function GetLdapDomainParts(ByVal sRawName As String) As List(Of String)
            Dim sDelimitor As Char() = {";"c}
            Dim sDotDelimitor As Char() = {"."c, ","c}
            Dim startDelimitor As Char() = {"/"c}
            Dim alReturn As New List(Of String)

            If sRawName Is Nothing Then Return alReturn
            If sRawName = "" Then Return alReturn

            Dim iIndex As Integer = sRawName.IndexOf("LDAP://")
            If iIndex = -1 Then Return alReturn
            Dim LDAP As String() = sRawName.Substring(iIndex + 7).Split(startDelimitor, StringSplitOptions.RemoveEmptyEntries)

            If LDAP(0).ToLower.Contains("dc=") Then
                Dim dcStrings As String() = LDAP(0).ToLower.Split(sDotDelimitor, StringSplitOptions.RemoveEmptyEntries)
                Dim dcCount As Integer = 0
                For Each dcString As String In dcStrings
                    If dcString.Contains("dc=") Then
                        dcCount = dcCount + 1
                    End If
                Next
                If dcCount > 1 Then
                    For Each dcString As String In dcStrings
                        If dcString.Contains("dc=") Then
                            Dim newstring As String = (dcString.Substring(dcString.IndexOf("dc=") + 3)).ToLower
                            If dcCount > 1 Then alReturn.Add(newstring)
                            dcCount = dcCount - 1
                        End If
                    Next
                End If
            ElseIf LDAP(0).ToLower.Contains(".") Then
                Dim dotStrings As String() = LDAP(0).ToLower.Split(sDotDelimitor, StringSplitOptions.RemoveEmptyEntries)
                ' The loop stops one short, so "corp.example.com" yields corp and example.
                For i As Integer = 0 To dotStrings.Length - 2
                    alReturn.Add(dotStrings(i).ToLower)
                Next
                ' With a second segment such as "cn=x,dc=a,dc=b", its dc parts except the last are
                ' appended, and values already present are skipped.
                If LDAP.Length = 2 Then
                    Dim groupstrings As String() = LDAP(1).ToLower.Split(sDotDelimitor, StringSplitOptions.RemoveEmptyEntries)
                    Dim groupCount As Integer = 0
                    For Each groupString As String In groupstrings
                        If groupString.Contains("dc=") Then
                            groupCount = groupCount + 1
                        End If
                    Next
                    If groupCount > 1 Then
                        For Each groupString As String In groupstrings
                            If groupString.Contains("dc=") Then
                                Dim newString As String = (groupString.Substring(groupString.IndexOf("dc=") + 3)).ToLower
                                If Not alReturn.Contains(newString) And groupCount > 1 Then alReturn.Add(newString)
                                groupCount = groupCount - 1
                            End If
                        Next
                    End If
                End If
            Else
                ' A first segment with neither dc= nor a dot produces no parts.
                Return alReturn
            End If

            Return alReturn

        End Function

    End Class

End Namespace
