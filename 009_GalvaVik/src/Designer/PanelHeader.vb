' Holds the settings of a panel header for XML serialization: title, display text, item-count
' strings, two display flags and an optional button. All strings start empty rather than Nothing.
' Initialise lets one header take over the text and icon settings of another.
Imports System.Xml.Serialization

Namespace Designer
    <System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class PanelHeader

        Private panelTitleField As String = ""

        Private panelHeaderDisplayTextField As String = ""

        Private totalItemsField As String = ""

        Private totalItemsTextField As String = ""

        ''' <summary>
        ''' The defaults differ: the expand/collapse icon is on and the panel button is off until
        ''' set.
        ''' </summary>
        Private hasExpandCollapseIconField As Boolean = True

        Private hasPanelButtonField As Boolean = False

        ''' <summary>
        ''' Starts as Nothing; Initialise copies neither this nor HasPanelButton, so a target header
        ''' keeps its own button settings.
        ''' </summary>
        Private panelButtonField As ButtonControl

        Public Property PanelTitle() As String
            Get
                Return Me.panelTitleField
            End Get
            Set
                Me.panelTitleField = value
            End Set
        End Property

        Public Property PanelHeaderDisplayText() As String
            Get
                Return Me.panelHeaderDisplayTextField
            End Get
            Set
                Me.panelHeaderDisplayTextField = value
            End Set
        End Property

        Public Property TotalItems() As String
            Get
                Return Me.totalItemsField
            End Get
            Set
                Me.totalItemsField = value
            End Set
        End Property

        Public Property TotalItemsText() As String
            Get
                Return Me.totalItemsTextField
            End Get
            Set
                Me.totalItemsTextField = value
            End Set
        End Property

        Public Property HasExpandCollapseIcon() As Boolean
            Get
                Return Me.hasExpandCollapseIconField
            End Get
            Set
                Me.hasExpandCollapseIconField = value
            End Set
        End Property

        Public Property HasPanelButton() As Boolean
            Get
                Return Me.hasPanelButtonField
            End Get
            Set
                Me.hasPanelButtonField = value
            End Set
        End Property

        Public Property PanelButton() As ButtonControl
            Get
                Return Me.panelButtonField
            End Get
            Set
                Me.panelButtonField = value
            End Set
        End Property

        ''' <summary>
        ''' Copies everyting from a nother control. It is assumed that both controls are of the same type.
        ''' </summary>
        Friend Sub Initialise(ByVal pctrl As PanelHeader)
            ' A missing source leaves every property of this header unchanged.
            If IsNothing(pctrl) Then
                Return
            End If
            Dim temp1 As Boolean = pctrl.HasExpandCollapseIcon()
            ' Boolean is a value type, so IsNothing on it is always False and the flag is always
            ' copied, including a False value.
            If Not IsNothing(temp1) Then HasExpandCollapseIcon = temp1
            ' Each string is copied only when the source value is not Nothing; an empty string
            ' still overwrites, so a source title of "" replaces a target title of "Orders".
            Dim temp As String = pctrl.PanelHeaderDisplayText()
            If Not IsNothing(temp) Then PanelHeaderDisplayText = temp
            temp = pctrl.PanelTitle
            If Not IsNothing(temp) Then PanelTitle = temp
            temp = pctrl.TotalItems
            If Not IsNothing(temp) Then TotalItems = temp
            temp = pctrl.TotalItemsText
            If Not IsNothing(temp) Then TotalItemsText = temp
        End Sub
    End Class
End Namespace
