' Shows a set of chosen items as one link button and keeps that set across postbacks in hidden
' fields. The items live as JSON in the _Value field; Items deserializes them once per instance
' and marks each selected. ReIniitalize serializes them back and joins their sorted texts into
' _Text, the tooltip and the link text, which is truncated to FieldMaxLength and HTML-encoded. It
' runs at Load, PreRender and SaveViewState, and a changed _Value on postback raises
' SelectedIndexChanged.
#Region "Imports statements"

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils

#End Region

Namespace Web.UI.WebControls

  Public Class QuickSelector
    Inherits CompositeControl

#Region "Constructor"

#End Region

#Region "Member Variables"

    Private _Link As LinkButton = New LinkButton
    Private _Text As HiddenField = New HiddenField
    ''' <summary>
    ''' Declared WithEvents so that its ValueChanged event reaches TextBox_TextChanged.
    ''' </summary>
    Private WithEvents _Value As HiddenField = New HiddenField
    Private _Items As New ListItemCollection
    ''' <summary>
    ''' Once true, Items returns the cached collection and no longer reads _Value.
    ''' </summary>
    Private _ItemIsSet As Boolean = False
    Private _Separator As String = ", "
    Private _FieldMaxLength As New HiddenField
    Private _AutoPostBack As Boolean = False
    Private URL As String = ""

#End Region

#Region "Base method overrides"
    ''' <summary>
    ''' The fixed child IDs also serve as the view-state keys in SaveViewState and LoadViewState.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)

      MyBase.OnInit(e)

      _Link.ID = "Link"
      _Text.ID = "Text"
      _Value.ID = "Value"
      _FieldMaxLength.ID = "FieldMaxLength"
      _FieldMaxLength.Value = "0"

    End Sub

    Protected Overrides Sub CreateChildControls()

      Controls.Add(_Link)
      Controls.Add(_Text)
      Controls.Add(_Value)
      Controls.Add(_FieldMaxLength)

    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      _Text.Value = ViewState(_Text.ID).ToString
      _Value.Value = ViewState(_Value.ID).ToString
      _Link.Text = ViewState(_Link.ID).ToString
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

      MyBase.OnLoad(e)

      ReIniitalize()

    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)

      MyBase.OnPreRender(e)

      ReIniitalize()

    End Sub

    ''' <summary>
    ''' Reading Items here deserializes _Value on the first call; the collection is then serialized
    ''' back, so edits made to Items earlier in the request end up in the hidden field.
    ''' </summary>
    Private Sub ReIniitalize()

      Dim maxLength As Integer
      Dim postBackLink As String

      'Recreate the list of items and values from the hidden field
      _Text.Value = ""

      Dim list As New List(Of String)
      For Each i As ListItem In Items
        list.Add(i.Text)
      Next

      ' Sorting affects only the displayed text while _Value keeps collection order; for example,
      ' items "b" then "a" display as "a, b".
      list.Sort()

      If Items.Count > 0 Then
        _Text.Value = String.Join(_Separator, list.ToArray())
      End If

      If Not _Items Is Nothing Then
        _Value.Value = MiscUtils.SerializeJSON(_Items)
      End If

      'Create Link and text from web control properties

      postBackLink = Page.ClientScript.GetPostBackClientHyperlink(Me, String.Empty)

      ' The tooltip keeps the full, untruncated text.
      ToolTip = _Text.Value

      _Link.Text = ToolTip

      _Link.Attributes.Remove("onclick")

      _Link.Font.Bold = Font.Bold
      _Link.Font.Italic = Font.Italic
      _Link.Font.Name = Font.Name
      _Link.Font.Names = Font.Names
      _Link.Font.Overline = Font.Overline
      _Link.Font.Size = Font.Size
      _Link.Font.Strikeout = Font.Strikeout
      _Link.Font.Underline = Font.Underline

      _Link.BackColor = BackColor
      _Link.BorderColor = BorderColor
      _Link.BorderStyle = BorderStyle
      _Link.BorderWidth = BorderWidth
      _Link.CssClass = CssClass
      _Link.ForeColor = ForeColor

      'Truncate text if specified
      maxLength = Convert.ToInt32(_FieldMaxLength.Value)
      ' With a max length of 5, "Apple, Pear" becomes "Apple..."; with the default of 0, any
      ' non-empty text becomes "...".
      If _Link.Text.Length > maxLength Then
        _Link.Text = ToolTip.Substring(0, maxLength) & "..."
      End If

      ' Encoding after truncation keeps the cut from splitting an entity.
      _Link.Text = System.Web.HttpUtility.HtmlEncode(_Link.Text)

      ' The placeholder is assigned after encoding so its entities stay as written, leaving a
      ' visible link when nothing is selected.
      If _Link.Text = "" Then
        _Link.Text = "&nbsp;&nbsp;&nbsp;&nbsp;"
      End If

      ' The control's own onclick is cleared too, so its tag gets none.
      If Not Enabled Then
        _Link.Enabled = False
        _Link.OnClientClick = ""
        _Link.Attributes("onclick") = ""
        MyBase.Attributes("onclick") = ""
      End If
    End Sub

    ''' <summary>
    ''' Rebuilding first makes the saved values match the current Items.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      Dim o As Object

      ReIniitalize()

      ViewState(_Text.ID) = _Text.Value
      ViewState(_Value.ID) = _Value.Value
      ViewState(_Link.ID) = _Link.Text

      o = MyBase.SaveViewState()

      Return o
    End Function

    Protected Overrides Sub RenderChildren(ByVal writer As System.Web.UI.HtmlTextWriter)
      If Me.Enabled Then
        ' The click handler sits on the control's own tag (RenderBeginTag), which wraps this div,
        ' so the whole button area responds once.
        writer.WriteLine("<div class=""themeButtonMini"">")
      Else
        writer.WriteLine("<div class=""themeButtonMini themeButtonMiniDisabled"">")
      End If
      MyBase.RenderChildren(writer)
      writer.WriteLine("</div>")
    End Sub

    Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
      writer.AddAttribute("name", Me.UniqueID)
      MyBase.RenderBeginTag(writer)
    End Sub

    <Browsable(False)> _
    Public Shadows ReadOnly Property Attributes() As System.Web.UI.AttributeCollection
      Get
        Attributes = MyBase.Attributes
      End Get
    End Property

    <Browsable(False)> _
    Private Shadows Property ToolTip() As String
      Get
        Return MyBase.ToolTip
      End Get
      Set(ByVal value As String)
        MyBase.ToolTip = value
      End Set
    End Property

#End Region

#Region "Public API"

    <DefaultValue(False), Category("Behavior"), Description("Automatically postback to the server after selection is changed")> _
    Public Property AutoPostBack() As Boolean
      Get
        Return _AutoPostBack
      End Get
      Set(ByVal Value As Boolean)
        _AutoPostBack = Value
      End Set
    End Property

    ''' <summary>
    ''' Runs when the posted _Value differs from the value it held before, and re-raises that as
    ''' SelectedIndexChanged from this control.
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Value.ValueChanged
      RaiseEvent SelectedIndexChanged(Me, New System.EventArgs)
    End Sub

    <Browsable(False)> _
    Public Property PostBackUrl() As String
      Get
        Return URL
      End Get
      Set(ByVal Value As String)
        URL = Value
      End Set
    End Property

    Public Event SelectedIndexChanged As EventHandler

    <Browsable(False)> _
    Public ReadOnly Property Items() As ListItemCollection
      Get

        If _ItemIsSet Then Return _Items

        ' An empty hidden value yields a new empty collection; otherwise every deserialized item
        ' is marked selected.
        If _Value.Value = "" Then
          _Items = New ListItemCollection
        Else
          _Items = MiscUtils.DeserializeJSON(_Value.Value)

          'Preselect ListItems in the collection
          For Each Item As ListItem In _Items
            Item.Selected = True
          Next

        End If

        _ItemIsSet = True

        Return _Items

      End Get
    End Property

    ''' <summary>
    ''' Returns the first item in collection order, not the sorted display order, or Nothing when
    ''' there are none.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property SelectedItem() As ListItem
      Get
        If Items.Count = 0 Then
          Return Nothing
        End If
        Return Items(0)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedValue() As String
      Get
        If Items.Count = 0 Then
          Return Nothing
        End If
        Return Items(0).Value
      End Get
    End Property

    ''' <summary>
    ''' Empties the cached collection; the next ReIniitalize writes the empty list into _Value, and
    ''' the link shows the blank placeholder.
    ''' </summary>
    Public Sub ClearSelection()
      Items.Clear()
    End Sub

    ''' <summary>
    ''' The length is stored as a string in a hidden field so it is posted back with the form;
    ''' ReIniitalize converts it back to an integer.
    ''' </summary>
    Public Sub SetFieldMaxLength(ByVal fieldMaxLength As Integer)
      _FieldMaxLength.Value = fieldMaxLength.ToString()
    End Sub

#End Region

  End Class

End Namespace
