' Holds the state and XML helpers for a substitution dialog: the component attributes, the IML
' serializer, the namespace manager, a value table and the list of database connections, exposed
' through thin properties over public fields. SelectGenNode and SelectGenNodes build XPath queries
' over elements under the GEN prefix. A tag name and a GEN:NAME attribute value can narrow the
' query, and the namespace manager passed in must map that prefix. The other helpers switch
' between two panels, find a list item while ignoring case, and look up a connection by name.
Imports System.Xml
Imports BaseClasses.Utils
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class SubstitutionDialog
    Inherits DesignerFormBase

    'data members
    Friend Const GenPrefix As String = "GEN"
    Friend IsActiveFlag As Boolean
    Friend ComponentAttributeStore As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Friend LanrodexSerializerStore As GalvaVik.Designer.ImlParser.LanrodexXmlSerializer
    Friend DesignerHelper As GalvaVik.Designer.DesignerSession
    Friend ValueTableStore As Hashtable
    Friend XmlNamespaceStore As XmlNamespaceManager
    Friend Const PleaseSelectText As String = "<Please Select>"
    Friend Const CopiedToText As String = "will be copied to"
    Friend IsSyncing As Boolean
    Friend IsValid As Boolean
    Friend SelectedValue As String
    Friend DatabaseConnections As ArrayList
    Friend Const InvalidText As String = "Invalid"
    Friend IsCodePreviewDirty As Boolean

    Friend Property ValueTable() As Hashtable
        Get
            Return ValueTableStore
        End Get
        Set(ByVal value As Hashtable)
            ValueTableStore = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides any base-class member with the same name, so code holding a DesignerFormBase
    ''' reference will not reach this property.
    ''' </summary>
    Friend Shadows Property ComponentAttributeGroup() As GalvaVik.Designer.Cdf.ComponentAttributeGroup
        Get
            Return ComponentAttributeStore
        End Get
        Set(ByVal value As GalvaVik.Designer.Cdf.ComponentAttributeGroup)
            ComponentAttributeStore = value
        End Set
    End Property

    Private Property ImlDocument() As GalvaVik.Designer.ImlParser.LanrodexXmlSerializer
        Get
            Return Me.LanrodexSerializerStore
        End Get
        Set(ByVal value As GalvaVik.Designer.ImlParser.LanrodexXmlSerializer)
            Me.LanrodexSerializerStore = value
        End Set
    End Property

    Private Property Nsm() As XmlNamespaceManager
        Get
            Return Me.XmlNamespaceStore
        End Get
        Set(ByVal value As XmlNamespaceManager)
            Me.XmlNamespaceStore = value
        End Set
    End Property

    ''' <summary>
    ''' tagName must not be Nothing, because Equals is called on it. An empty tag matches any GEN
    ''' element. SelectSingleNode returns the first match in document order, or Nothing.
    ''' </summary>
    Friend Function SelectGenNode(ByVal node As XmlNode, ByVal tagName As String, ByVal name As String, ByVal namespaceManager As XmlNamespaceManager) As XmlNode
        Dim xpath As String = ".//GEN:*"
        If Not tagName.Equals("") Then
            ' The tag is upper-cased, so tagName "field" with name "Cust" gives
            ' ".//GEN:FIELD[@GEN:NAME='Cust']".
            xpath = ".//GEN:" & StringUtils.InvariantUCase(tagName.ToUpper())
        End If
        ' A name that is Nothing or only whitespace adds no attribute filter.
        If name IsNot Nothing AndAlso name.Trim() <> "" Then
            xpath = xpath & "[@GEN:NAME='" & name & "']"
        End If
        Return node.SelectSingleNode(xpath, namespaceManager)
    End Function

    Friend Function SelectGenNodes(ByVal node As XmlNode, ByVal name As String, ByVal namespaceManager As XmlNamespaceManager) As XmlNodeList
        Dim xpath As String = ".//GEN:*"
        If name IsNot Nothing AndAlso name.Trim() <> "" Then
            xpath = xpath & "[@GEN:NAME='" & name & "']"
        End If
        ' With no name filter, this returns every GEN element below the node, at any depth.
        Return node.SelectNodes(xpath, namespaceManager)
    End Function

    Friend Function IsContentType(ByVal typeName As String) As Boolean
        ' The cases are "TEMPLATE" and "GROUP" and the comparison is exact, so "Template" in mixed
        ' case returns True.
        Select Case typeName
            Case "Template".ToUpper(), "Group".ToUpper()
                Return False
        End Select
        Return True
    End Function

    Private Sub RefreshControls()
        Me.PopulateControls()
    End Sub

    Private Sub ShowDatabaseTableFieldGroup(ByVal visible As Boolean)
        ' The two panels are always set to opposite states, so exactly one of them is visible
        ' after each call.
        Me.DatabaseTableFieldGroupPanel.Visible = visible
        Me.RegularSubstitutionsPanel.Visible = Not visible
    End Sub

    Friend Property IsActive() As Boolean
        Get
            Return IsActiveFlag
        End Get
        Set(ByVal value As Boolean)
            IsActiveFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the first item whose value matches, ignoring case. For
    ''' example, "ABC" matches an item with value "abc". Returns -1 if nothing matches.
    ''' </summary>
    Private Function FindItemIndex(ByVal list As ListBox, ByVal value As String) As Integer
        Dim index As Integer = 0
        For Each item As System.Web.UI.WebControls.ListItem In list.Items
            If StringUtils.InvariantLCase(item.Value) = StringUtils.InvariantLCase(value) Then
                Return index
            End If
            index += 1
        Next
        Return -1
    End Function

    Private Sub Control_Changed(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' A linear search with an exact, case-sensitive name match. DatabaseConnections must be set
    ''' beforehand, and CType fails on any element that is not a DatabaseConnection. Returns Nothing
    ''' if no connection matches.
    ''' </summary>
    Private Function GetDatabaseConnection(ByVal connectionName As String) As BaseClasses.Configuration.DatabaseConnection
        Dim enumerator As IEnumerator = DatabaseConnections.GetEnumerator()
        While enumerator.MoveNext()
            Dim connection As BaseClasses.Configuration.DatabaseConnection = CType(enumerator.Current, BaseClasses.Configuration.DatabaseConnection)
            If connection.ConnectionName = connectionName Then
                Return connection
            End If
        End While
        Return Nothing
    End Function
End Class
End Namespace
