' Defines the tree node used by the designer trees, which adds a node kind, a status and an
' optional CBF file path to PrunableTreeNode. AddNode is the entry point for building a tree. It
' looks up a child by its text and creates one when none exists, placing it by hand when the add
' is unsorted so folders come before files. When the child already exists, it only adjusts that
' child's image indexes. Each call ends by clearing IsDirty on both the returned child and this
' node.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports BaseClasses.Utils
Imports Microsoft.VisualBasic

Namespace DesignerUI

    Friend Class DesignerTreeNode
        Inherits PrunableTreeNode

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum TreeNodeType
            ApplicationDocumentation
            Ascx
            Aspx
            BaseClassesDocumentation
            Config
            CSharpClass
            CSharpCodeBehind
            DatabaseConnection
            DatabaseQuery
            DatabaseTable
            DatabaseField
            DatabaseView
            Folder
            Generic
            Html
            Image
            Master
            Sql
            StyleSheet
            VisualBasicClass
            VisualBasicCodeBehind
            Report
            Word
            Sitemap
        End Enum

        ''' <summary>
        ''' Positions in the image list DesignerTreeView.LoadImages fills for both trees.
        ''' </summary>
        Friend Enum TreeNodeImageIndex
            ClosedFolder = 5
            StoredProcedureFolder = 9
            Page = 11
            StarredPage = 13
            VBClase = 17
            CSClass = 18
            StoredProcedure = 19
            MobilePage = 34
            StarredMobilePage = 35
        End Enum

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum TreeNodeStatusType
            Active
            Inactive
            Outdated
        End Enum

        Private _nodeType As TreeNodeType
        Private _nodeStatus As TreeNodeStatusType
        ''' <summary>
        ''' This field is written only through CBFFile, and LayoutFile derives its value from it.
        ''' </summary>
        Private _cbfFile As String

        Friend Property NodeType() As TreeNodeType
            Get
                Return _nodeType
            End Get
            Set(ByVal value As TreeNodeType)
                _nodeType = value
            End Set
        End Property

        Friend Property NodeStatus() As TreeNodeStatusType
            Get
                Return _nodeStatus
            End Get
            Set(ByVal value As TreeNodeStatusType)
                _nodeStatus = value
            End Set
        End Property

        Friend ReadOnly Property LayoutFile() As String
            Get
                ' When no CBF file is set, the property returns Nothing instead of calling Replace
                ' on a null string.
                If _cbfFile Is Nothing Then
                    Return Nothing
                End If

                ' Every occurrence of ".xml" is swapped, so "Pages/Home.xml" gives
                ' "Pages/Home.html", and a path without ".xml" comes back unchanged.
                Return _cbfFile.Replace(".xml", ".html")
            End Get
        End Property

        Friend Property CBFFile() As String
            Get
                Return _cbfFile
            End Get
            Set(ByVal value As String)
                _cbfFile = value
            End Set
        End Property

        Friend Sub New(ByVal nodeText As String, ByVal nodeImageIndex As Integer, ByVal nodeSelectedImageIndex As Integer, ByVal typeOfNode As TreeNodeType, ByVal statusOfNode As TreeNodeStatusType)
            ' Text and both image indexes go to the base node, while kind and status are kept here
            ' and decide placement in AddNode.
            MyBase.New(nodeText, nodeImageIndex, nodeSelectedImageIndex)
            _nodeType = typeOfNode
            _nodeStatus = statusOfNode
        End Sub

        Friend Overloads Function AddNode(ByVal nodeText As String, ByVal nodeImageIndex As Integer, ByVal nodeSelectedImageIndex As Integer, ByVal typeOfNode As TreeNodeType, ByVal statusOfNode As TreeNodeStatusType, Optional ByVal sorted As Boolean = True) As DesignerTreeNode
            ' A child with the same text is reused, so repeated calls for that text return the
            ' existing node instead of adding another. The cast requires that child to be a
            ' DesignerTreeNode.
            Dim tempNode As DesignerTreeNode = CType(Me.FindNode(nodeText, False), DesignerTreeNode)

            ' Add the node if it's not already present
            If IsNothing(tempNode) Then
                ' Add the node
                tempNode = New DesignerTreeNode(nodeText, nodeImageIndex, nodeSelectedImageIndex, typeOfNode, statusOfNode)
                Dim isFolderNode As Boolean = typeOfNode = TreeNodeType.Folder
                ' Only folders and these file kinds take part in the manual ordering, so database
                ' items, images, configs and similar kinds skip it.
                Dim isFile As Boolean = (typeOfNode = TreeNodeType.Ascx) Or (typeOfNode = TreeNodeType.Aspx) _
                 Or (typeOfNode = TreeNodeType.CSharpClass) _
                 Or (typeOfNode = TreeNodeType.CSharpCodeBehind) _
                 Or (typeOfNode = TreeNodeType.Html) _
                 Or (typeOfNode = TreeNodeType.Sql) _
                 Or (typeOfNode = TreeNodeType.Sitemap) _
                 Or (typeOfNode = TreeNodeType.VisualBasicClass) _
                 Or (typeOfNode = TreeNodeType.Report) _
                 Or (typeOfNode = TreeNodeType.Word) _
                 Or (typeOfNode = TreeNodeType.Master) _
                 Or (typeOfNode = TreeNodeType.VisualBasicCodeBehind)

                If Not sorted AndAlso (isFolderNode Or isFile) Then
                    ' Want to keep all folder at top, file after folders.
                    Dim foundlocation As Integer = 0
                    For Each childNode As DesignerTreeNode In Me.Nodes
                        Dim treenodeTarget As Boolean = childNode.NodeType = TreeNodeType.Folder
                        If (isFolderNode And treenodeTarget) Or (Not isFolderNode And Not treenodeTarget) Then
                            ' Upper-casing both texts makes the comparison ignore case. The scan
                            ' stops at the first same-kind sibling whose text compares as 1
                            ' against the new one.
                            If (StringUtils.InvariantUCase(childNode.Text).CompareTo(StringUtils.InvariantUCase(tempNode.Text)) = 1) Then
                                Exit For
                            End If
                            foundlocation += 1
                            Continue For
                        End If
                        ' A file being added steps over every folder it meets. A folder being
                        ' added meets files without moving the position.
                        If (Not isFolderNode And treenodeTarget) Then
                            'Don't want to add anything before the folder in the top
                            foundlocation += 1
                            Continue For
                        End If
                    Next
                    'Insert at right place
                    Me.Nodes.Insert(foundlocation, tempNode)
                End If

                ' The node is then handed to the base AddNode with the same sorted flag.
                Me.AddNode(tempNode, sorted)
            Else
                ' If the node exists, see if it has the right image
                Dim valueIfSelected As Integer = -1
                Dim valueIfSelected2 As Integer = -1

                ' Some selected indexes have alternates that an existing node may already show.
                ' For example, 34 (MobilePage) accepts 35 (StarredMobilePage) and 39, and 11
                ' (Page) accepts 13 (StarredPage) and 14. Any other incoming value leaves both
                ' alternates at -1.
                If nodeSelectedImageIndex = 34 Then
                    valueIfSelected = 35
                    valueIfSelected2 = 39
                ElseIf nodeSelectedImageIndex = 36 Then
                    valueIfSelected = 37
                ElseIf nodeSelectedImageIndex = 11 Then
                    valueIfSelected = 13
                    valueIfSelected2 = 14
                ElseIf nodeSelectedImageIndex = 15 Then
                    valueIfSelected = 38
                End If

                ' An existing node keeps its selected image when that image equals the incoming
                ' index or one of its alternates. With incoming 11, a current 13 stays, while a
                ' current 17 becomes 11.
                If (tempNode.SelectedImageIndex <> nodeSelectedImageIndex) _
                  AndAlso (tempNode.SelectedImageIndex <> valueIfSelected) _
                  AndAlso (tempNode.SelectedImageIndex <> valueIfSelected2) _
                  Then
                    tempNode.SelectedImageIndex = nodeSelectedImageIndex
                End If

                ' The normal image is tested against the same alternates, which come from the
                ' selected index rather than from nodeImageIndex.
                If (tempNode.ImageIndex <> nodeImageIndex) _
                  AndAlso (tempNode.ImageIndex <> valueIfSelected) AndAlso (tempNode.ImageIndex <> valueIfSelected2) Then
                    tempNode.ImageIndex = nodeImageIndex
                End If
            End If

            ' Both flags are cleared on the create and reuse paths alike, even when an image index
            ' was just changed.
            tempNode.IsDirty = False
            Me.IsDirty = False
            Return tempNode
        End Function
    End Class

End Namespace
