' Holds one parent entry of a menu as an XML-serializable record, with a name, level, image URL
' and tooltip. Initialise copies the name and level from another node.
#Region " Imports "
Imports System.Xml.Serialization
#End Region

Namespace Designer
<System.Serializable(), System.ComponentModel.DesignerCategory("code"), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
  Public Class MenuNode
	''' <summary>
	''' Strings start as "" and the level as 0, so unset members still serialize as empty values.
	''' </summary>
	Public Sub New()
        m_nodename = ""
        m_nodelevel = 0
        m_imageurl = ""
        m_tooltip = ""
    End Sub
    Private m_nodename As String
    Public Property NodeName() As String
        Get
            Return m_nodename
        End Get
        Set(ByVal Value As String)
            m_nodename = Value
        End Set
    End Property

    Private m_nodelevel As Integer
    Public Property NodeLevel() As Integer
        Get
            Return m_nodelevel
        End Get
        Set(ByVal Value As Integer)
            m_nodelevel = Value
        End Set
    End Property

    Private m_imageurl As String
    Public Property ImageURL() As String
        Get
            Return m_imageurl
        End Get
        Set(ByVal Value As String)
            m_imageurl = Value
        End Set
    End Property

    Private m_tooltip As String
    Public Property Tooltip() As String
        Get
            Return m_tooltip
        End Get
        Set(ByVal Value As String)
            m_tooltip = Value
        End Set
    End Property

#Region " Initialise "
    ''' <summary>
    ''' Does nothing when the source is Nothing. Only NodeLevel and NodeName are copied, and
    ''' ImageURL and Tooltip keep their current values.
    ''' </summary>
    Friend Sub Initialise(ByVal tctrl As MenuNode)

        If IsNothing(tctrl) Then
            Exit Sub
        End If

        '___________ Section Element  _________
        Dim sourceLevel As Integer = tctrl.NodeLevel
        ' An Integer boxed for IsNothing is never Nothing, so the source level is copied every
        ' time.
        If Not IsNothing(sourceLevel) Then
            NodeLevel = sourceLevel
        End If

        '___________ Section Element  _________
        Dim sourceName As String = tctrl.NodeName
        ' A Nothing name on the source leaves this node's name as it was, "" after construction.
        If Not IsNothing(sourceName) Then
            NodeName = sourceName
        End If

    End Sub
#End Region

End Class
End Namespace
