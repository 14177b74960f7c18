' Turns a hyperlink into a popup opener: the browser runs an onclick script instead of following
' the link. OnClick builds that script from Mode, passing the URL, name, features and arguments as
' script string literals to one of three AspxTextWriter call builders, then appends "return
' false;". AddAttributesToRender swaps the href for "javascript:" while the base attributes are
' written, then adds the onclick. The settings round-trip through view state.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils

#End Region

Namespace Web.UI.WebControls

  <ToolboxData("<{0}:PopupWindowHyperLink runat=server></{0}:PopupWindowHyperLink>"), _
  DefaultProperty("Text")> _
  Public Class PopupWindowHyperLink
    Inherits HyperLink

#Region "Declarations"

#End Region

#Region "Constructor"

#End Region

#Region "Static methods"
    <Serializable()> _
    Public Enum PopupMode
      Normal
      Modal
      Modeless
    End Enum

    ''' <summary>
    ''' Spaces become underscores and the match ignores case, so "modal" parses to Modal; Enum.Parse
    ''' also accepts a numeric string such as "2", giving Modeless. Any failure, including a Nothing
    ''' argument, is rethrown as an ArgumentException naming "s", with the original as the inner
    ''' exception.
    ''' </summary>
    Public Shared Function ToPopupMode(ByVal s As String) As PopupMode

      If True Then
        Try
          Dim s1 As String = s.Replace(" ", "_")
          Return CType([Enum].Parse(GetType(PopupMode), s1, True), PopupMode)
        Catch ex As Exception
          Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(PopupMode)), "s", ex)
        End Try
      End If

    End Function
#End Region

#Region "Method overrides"

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Only Normal mode reads this; when true, focus is called on the opened window.
    ''' </summary>
    Private _IsAutoFocus As Boolean = True
    Private _WindowFeatures As String
    Private _WindowName As String
    Private _WindowArguments As String
    Private _Mode As PopupMode = PopupMode.Normal

#End Region

#Region "Properties"

#End Region

#Region "Public API"

    <Category("Behavior"), Bindable(True), DefaultValue("True")> _
    Public Property IsAutoFocus() As Boolean
      Get
        Return _IsAutoFocus
      End Get
      Set(ByVal Value As Boolean)
        _IsAutoFocus = CBool(Value)
      End Set
    End Property

    <Category("Behavior"), Bindable(True), DefaultValue("")> _
    Public Property WindowFeatures() As String
      Get
        Return _WindowFeatures
      End Get
      Set(ByVal Value As String)
        ' Len of Nothing is 0, so an empty string and Nothing are both stored as Nothing, and the
        ' matching parameter property then returns Nothing.
        If Len(Value) < 1 Then
          Value = Nothing
        End If
        _WindowFeatures = CType(Value, String)
      End Set
    End Property

    ''' <summary>
    ''' Resolves an app-relative NavigateUrl through ResolveUrl before quoting it; an empty URL
    ''' skips resolution but is still quoted, and only Nothing gives Nothing.
    ''' </summary>
    Protected Overridable ReadOnly Property WindowUrlParam() As String
      Get

        If True Then
          Dim windowUrl As String = Me.NavigateUrl
          If Len(windowUrl) > 0 Then
            windowUrl = ResolveUrl(windowUrl)
          End If

          If IsNothing(windowUrl) Then
            Return Nothing
          Else
            Return AspxTextWriter.CreateJScriptStringLiteral(windowUrl)
          End If
        End If

      End Get
    End Property

    ''' <summary>
    ''' This and the features and arguments parameters pass Nothing through and otherwise return the
    ''' value as a script string literal.
    ''' </summary>
    Protected Overridable ReadOnly Property WindowNameParam() As String
      Get

        If True Then
          If IsNothing(WindowName) Then
            Return Nothing
          Else
            Return AspxTextWriter.CreateJScriptStringLiteral(Me.WindowName)
          End If
        End If

      End Get
    End Property

    Protected Overridable ReadOnly Property WindowFeaturesParam() As String
      Get
        If IsNothing(WindowFeatures) Then
          Return Nothing
        Else
          Return AspxTextWriter.CreateJScriptStringLiteral(WindowFeatures)
        End If

      End Get
    End Property

    Protected Overridable ReadOnly Property WindowArgumentsParam() As String
      Get

        If True Then
          If IsNothing(WindowArguments) Then
            Return Nothing
          Else
            Return AspxTextWriter.CreateJScriptStringLiteral(WindowArguments)
          End If
        End If
      End Get
    End Property

    ''' <summary>
    ''' Modal and Modeless pass WindowArguments where Normal passes WindowName. With Mode Normal and
    ''' IsAutoFocus set, the result is the call from CreateJScriptFunctionCall_WindowOpen followed
    ''' by ".focus(); return false;".
    ''' </summary>
    Public Overridable ReadOnly Property OnClick() As String
      Get
        ' Here we create the JavaScript function call based on the properties we've been given
        Dim fun As String = ""

        ' A Mode value outside the three cases leaves fun empty, giving just "; return false;".
        Select Case Mode
          Case PopupMode.Normal
            fun = AspxTextWriter.CreateJScriptFunctionCall_WindowOpen(Me.WindowUrlParam, Me.WindowNameParam, Me.WindowFeaturesParam, False)
            If IsAutoFocus Then
              fun += ".focus()"
            End If
          Case PopupMode.Modal
            fun = AspxTextWriter.CreateJScriptFunctionCall_WindowShowModalDialog(Me.WindowUrlParam, Me.WindowArgumentsParam, Me.WindowFeaturesParam)
          Case PopupMode.Modeless
            fun = AspxTextWriter.CreateJScriptFunctionCall_WindowShowModelessDialog(Me.WindowUrlParam, Me.WindowArgumentsParam, Me.WindowFeaturesParam)
        End Select

        ' Returning false keeps the link from navigating or posting back
        Return String.Format("{0}; return false;", fun)
      End Get

    End Property

    <Category("Behavior"), Bindable(True), DefaultValue("")> _
    Public Property WindowName() As String
      Get
        Return _WindowName
      End Get
      Set(ByVal Value As String)
        If Len(Value) < 1 Then
          Value = Nothing
        End If

        _WindowName = CType(Value, String)
      End Set
    End Property

    <Category("Behavior"), Bindable(True), DefaultValue("")> _
    Public Property WindowArguments() As String
      Get
        Return _WindowArguments
      End Get
      Set(ByVal Value As String)
        If Len(Value) < 1 Then
          Value = Nothing
        End If

        _WindowArguments = CType(Value, String)
      End Set
    End Property

    <Category("Behavior"), Bindable(True), DefaultValue("Normal")> _
    Public Property Mode() As PopupMode
      Get
        Return _Mode
      End Get
      Set(ByVal Value As PopupMode)
        _Mode = Value
      End Set
    End Property

#End Region

#Region "Internal Methods"

    Protected Overrides Sub AddAttributesToRender(ByVal writer As System.Web.UI.HtmlTextWriter)
      ' What follows is the only way to remove the "href" attribute from the Anchor tag
      ' When "href" is present, the JavaScript associated with the "Onclick" event is superseded.
      Dim url As String = NavigateUrl
      NavigateUrl = "javascript:"
      MyBase.AddAttributesToRender(writer)
      ' NavigateUrl is restored before OnClick is read, so the popup script still gets the real
      ' URL.
      NavigateUrl = url

      ' Add the "Onclick" attribute so we get the JavaScript function call
      writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Me.OnClick, True)
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Me._IsAutoFocus = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetBoolean(Me.ViewState, "IF", True)
      Me._WindowFeatures = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "WF", Nothing)
      Me._WindowName = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "WN", Nothing)
      Me._WindowArguments = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "WA", Nothing)
      ' Mode is stored as a plain integer; when "Mo" is missing, CInt(Nothing) is 0, which is
      ' Normal.
      Me._Mode = CType(CInt(Me.ViewState("Mo")), PopupMode)

    End Sub

    Protected Overrides Function SaveViewState() As Object
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "IF", Me._IsAutoFocus, True)
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "WF", Me._WindowFeatures, CStr(Nothing))
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "WN", Me._WindowName, CStr(Nothing))
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "WA", Me._WindowArguments, CStr(Nothing))
      ' Unlike the other settings, Mode is written on every save.
      Me.ViewState("Mo") = Me._Mode
      Return MyBase.SaveViewState()
    End Function

#End Region

  End Class

End Namespace
