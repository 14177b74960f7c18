' Stand-in for Microsoft.SharePoint.Administration.SPWebConfigModification: one web.config change,
' named by an XPath under a parent XPath, applied by SPWebService.ApplyWebConfigModifications.
Imports System.Xml

Namespace Microsoft.SharePoint.Administration

    Public Class SPWebConfigModification

        Public Enum SPWebConfigModificationType
            EnsureChildNode
            EnsureAttribute
            EnsureSection
        End Enum

        Public Sub New(ByVal name As String, ByVal path As String)
            Me.Name = name
            Me.Path = path
        End Sub

        ''' <summary>XPath of the node (child node), the attribute name, or the section name.</summary>
        Public Property Name As String
        ''' <summary>XPath of the parent node.</summary>
        Public Property Path As String
        Public Property Owner As String
        Public Property Sequence As UInteger
        Public Property Type As SPWebConfigModificationType
        Public Property Value As String

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As SPWebConfigModification = TryCast(obj, SPWebConfigModification)
            Return other IsNot Nothing AndAlso other.Name = Name AndAlso other.Path = Path AndAlso
                other.Owner = Owner AndAlso other.Type = Type AndAlso other.Value = Value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (Name & "|" & Path).GetHashCode()
        End Function

        Friend Sub ApplyTo(ByVal doc As XmlDocument)
            Dim parent As XmlNode = doc.SelectSingleNode(Path)
            If parent Is Nothing Then
                Throw New InvalidOperationException("The web.config has no node at " & Path & " for the modification " & Name & ".")
            End If
            Select Case Type
                Case SPWebConfigModificationType.EnsureSection
                    If parent.SelectSingleNode(Name) Is Nothing Then
                        parent.AppendChild(doc.CreateElement(Name))
                    End If
                Case SPWebConfigModificationType.EnsureAttribute
                    DirectCast(parent, XmlElement).SetAttribute(Name, Value)
                Case SPWebConfigModificationType.EnsureChildNode
                    Dim existing As XmlNode = parent.SelectSingleNode(Name)
                    Dim fragment As XmlDocumentFragment = doc.CreateDocumentFragment()
                    fragment.InnerXml = Value
                    If existing Is Nothing Then
                        parent.AppendChild(fragment)
                    Else
                        parent.ReplaceChild(fragment, existing)
                    End If
            End Select
        End Sub
    End Class

End Namespace
