' Extends the standard ASP.NET calendar with links that move the visible date back or forward by
' whole years. Render draws the base calendar into a string, builds a previous-year and a
' next-year table cell through RenderYearChangeButton and RenderCalendarCell, then splices those
' cells into the title row by plain text search. If the splicing throws, the base HTML is written
' unchanged. The four year settings round-trip through view state under short keys, with the same
' defaults on save and load, and year links post back to the inherited postback handling, which
' this class does not override.
#Region "Imports statements"

Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports BaseClasses.Resources
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Text

#End Region

Namespace Web.UI.WebControls

  <ToolboxData("<{0}:Calendar runat=server></{0}:Calendar>")> _
  Public Class Calendar
    Inherits System.Web.UI.WebControls.Calendar

#Region "Declarations"
    Private _HtmlAttributes As AttributeCollectionWrapper
#End Region

#Region "Constructor"

#End Region

#Region "Method overrides"

    Public ReadOnly Property HtmlAttributes() As AttributeCollectionWrapper
      Get
        ' Created on first access and reused afterwards, so every caller gets the same wrapper
        ' over Attributes.
        If IsNothing(_HtmlAttributes) Then
          _HtmlAttributes = New  _
         AttributeCollectionWrapper(Me.Attributes)
        End If
        Return _HtmlAttributes
      End Get
    End Property

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' The defaults are HTML entities; these constants are also passed as the defaults in
    ''' LoadViewState and SaveViewState.
    ''' </summary>
    Private Const DEFAULT_NextYearText As String = "&gt;&gt;"
    Private _NextYearText As String = DEFAULT_NextYearText

    Private Const DEFAULT_PrevYearText As String = "&lt;&lt;"
    Private _PrevYearText As String = DEFAULT_PrevYearText

    ''' <summary>
    ''' Render adds the year links only when this and ShowTitle are both true.
    ''' </summary>
    Private _ShowNextPrevYear As Boolean = True
    Private Const DEFAULT_NextPrevYearIncrement As Integer = 1
    Private _NextPrevYearIncrement As Integer = DEFAULT_NextPrevYearIncrement

    ''' <summary>
    ''' Year link arguments count the whole days from this date to the target date; for example, a
    ''' target of 1 Jan 2001 gives 366 and the argument "V366".
    ''' </summary>
    Private Shared _BaseDate As DateTime = New DateTime(2000, 1, 1)

#End Region

#Region "Public API"
    <Category("Appearance"), Bindable(True), Description("The text displayed by the button which navigates to the next year."), DefaultValue("&gt;&gt;")> _
    Public Property NextYearText() As String
      Get
        Return _NextYearText
      End Get
      Set(ByVal value As String)
        _NextYearText = CStr(value)
      End Set
    End Property

    <Category("Appearance"), Bindable(True), Description("The text displayed by the button which navigates to the previous year."), DefaultValue("&lt;&lt;")> _
    Public Property PrevYearText() As String
      Get
        Return _PrevYearText
      End Get
      Set(ByVal value As String)
        _PrevYearText = CStr(value)
      End Set
    End Property

    <Category("Appearance"), Bindable(True), Description("Determines whether buttons for navigating by year are rendered."), DefaultValue(True)> _
    Public Property ShowNextPrevYear() As Boolean
      Get
        Return _ShowNextPrevYear
      End Get
      Set(ByVal value As Boolean)
        _ShowNextPrevYear = CBool(value)
      End Set
    End Property

    <Category("Appearance"), Bindable(True), Description("Determines the number of years to (de/in)crement when navigating by year(s)."), DefaultValue("1")> _
    Public Property NextPrevYearIncrement() As Integer
      Get
        Return _NextPrevYearIncrement
      End Get
      Set(ByVal value As Integer)
        ' Zero and negative values are refused with a resource message whose {Parameter} and
        ' {Value} placeholders are filled in, so a value set here never reaches the zero check in
        ' RenderYearChangeButton.
        If value < 1 Then Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBePositive).Replace("{Parameter}", "NextPrevYearIncrement").Replace("{Value}", value.ToString()), Nothing)
        _NextPrevYearIncrement = CInt(value)
      End Set
    End Property
#End Region

#Region "Internal Methods"

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
      ' Without a page, or in the designer, the base rendering is written unchanged and no year
      ' links are added.
      If Me.Page Is Nothing OrElse (Me.Site IsNot Nothing AndAlso Me.Site.DesignMode) Then
        MyBase.Render(writer)
      ElseIf Me.ShowTitle AndAlso ShowNextPrevYear = True Then
        Dim nextHtml As String
        Dim prevHtml As String
        Dim cellStyle As TableItemStyle

        ' Let the control render all the normal stuff
        Dim sw As New StringWriter()
        ' The base calendar is rendered into a buffer so its HTML can be edited before it reaches
        ' the real writer.
        Dim hw As New HtmlTextWriter(sw)
        MyBase.Render(hw)
        hw.Flush()
        Dim calendarHtml As String = sw.ToString

        ' Both year cells share this style: the 15% width is set first, then CopyFrom overlays
        ' whatever NextPrevStyle sets, so a width set there replaces the 15%.
        cellStyle = New TableItemStyle
        cellStyle.Width = Unit.Percentage(15)
        cellStyle.CopyFrom(Me.NextPrevStyle)

        ' Render the prev year button as HTML
        sw = New StringWriter()
        hw = New HtmlTextWriter(sw)
        ' A negated increment makes the previous-year link; with the default of 1 it targets one
        ' year before VisibleDate.
        Me.RenderYearChangeButton(hw, cellStyle, -1 * Me.NextPrevYearIncrement, PrevYearText)
        hw.Flush()
        prevHtml = sw.ToString

        ' Render the next year button as HTML
        sw = New StringWriter()
        hw = New HtmlTextWriter(sw)
        Me.RenderYearChangeButton(hw, cellStyle, 1 * Me.NextPrevYearIncrement, NextYearText)
        hw.Flush()
        nextHtml = sw.ToString

        ' On any exception calendarHtml still holds the unmodified base HTML, so the calendar
        ' renders without year links rather than failing.
        Try
          calendarHtml = InsertPrevNextYearHtmlIntoStandardCalendarHtml(calendarHtml, prevHtml, nextHtml)
        Catch ex As Exception
          'Something went wrong. Abort and show what we did before
        End Try

        writer.Write(calendarHtml)
      Else
        MyBase.Render(writer)
      End If
    End Sub

    ''' <summary>
    ''' Walks from the outer table to its first row and cell, then to the nested table inside it and
    ''' that table's first plain "&lt;tr&gt;". It inserts the previous-year cell right after that
    ''' tag and the next-year cell just before the following "&lt;/tr&gt;". If any of the first four
    ''' searches misses, the next IndexOf gets a start of -1 and throws, which Render catches.
    ''' </summary>
    Private Function InsertPrevNextYearHtmlIntoStandardCalendarHtml(ByVal standardCalendarHtml As String, ByVal prevYearHtml As String, ByVal nextYearHtml As String) As String

      Dim trStart As Integer = 0
      trStart = standardCalendarHtml.IndexOf("<table", trStart, StringComparison.InvariantCulture)
      trStart = standardCalendarHtml.IndexOf("<tr", trStart, StringComparison.InvariantCulture)
      trStart = standardCalendarHtml.IndexOf("<td", trStart, StringComparison.InvariantCulture)
      trStart = standardCalendarHtml.IndexOf("<table", trStart, StringComparison.InvariantCulture)
      trStart = standardCalendarHtml.IndexOf("<tr>", trStart, StringComparison.InvariantCulture)

      ' Moving past the tag makes the previous-year cell the first child of the row.
      trStart += "<tr>".Length

      Dim trEnd As Integer = trStart
      trEnd = standardCalendarHtml.IndexOf("</tr>", trEnd, StringComparison.InvariantCulture)

      Dim outputHtml As New StringBuilder(standardCalendarHtml.Length + prevYearHtml.Length + nextYearHtml.Length)

      outputHtml.Append(standardCalendarHtml, 0, trStart)
      outputHtml.Append(prevYearHtml)
      outputHtml.Append(standardCalendarHtml, trStart, trEnd - trStart)
      outputHtml.Append(nextYearHtml)
      outputHtml.Append(standardCalendarHtml, trEnd, standardCalendarHtml.Length - trEnd)

      ' This rewrites every "width:70%;" in the whole output, not only the one in the title row.
      outputHtml.Replace("width:70%;", "width:100%;text-align:center;font-size:12px;white-space:nowrap")

      Return outputHtml.ToString

    End Function

    ''' <summary>
    ''' The target date is VisibleDate moved by numYears in the current culture's calendar. The text
    ''' is that date's year when NextPrevFormat is ShortMonth or FullMonth, and the custom text
    ''' otherwise; for example, 15 Mar 2010 with -1 under FullMonth shows "2009".
    ''' </summary>
    Private Sub RenderYearChangeButton(ByVal writer As HtmlTextWriter, ByVal style As TableItemStyle, ByVal numYears As Integer, ByVal customButtonText As String)
      Dim enabled As Boolean
      Dim buttonText As String
      Dim newDate As DateTime
      Dim argument As String
      Dim diff As TimeSpan

      If numYears = 0 Then Throw New ArgumentOutOfRangeException("numYears")
      enabled = Me.Enabled

      If Me.Page Is Nothing OrElse (Me.Site IsNot Nothing AndAlso Me.Site.DesignMode) Then
        enabled = False
      End If

      newDate = DateTimeFormatInfo.CurrentInfo.Calendar.AddYears(Me.VisibleDate, numYears)
      Select Case Me.NextPrevFormat
        Case NextPrevFormat.ShortMonth, NextPrevFormat.FullMonth
          buttonText = DateTimeFormatInfo.CurrentInfo.Calendar.GetYear(newDate).ToString
        Case Else
          buttonText = customButtonText
      End Select
      diff = newDate.Subtract(_BaseDate)
      argument = "V" & diff.Days.ToString(System.Globalization.CultureInfo.InvariantCulture)

      RenderCalendarCell(writer, style, buttonText, enabled, argument)
    End Sub

    ''' <summary>
    ''' Fallback link color when the cell style has none: the control's ForeColor, or black when
    ''' that is unset, as an HTML color string.
    ''' </summary>
    Private ReadOnly Property DefaultButtonColorText() As String
      Get
        Dim color As Color
        color = Me.ForeColor
        If color = color.Empty Then color = color.Black
        Return ColorTranslator.ToHtml(color)
      End Get
    End Property

    ''' <summary>
    ''' Writes one td carrying the style's attributes. With hasButton the text is wrapped in an
    ''' anchor whose href is the postback link for eventArgument; otherwise the text is written
    ''' bare, and in neither case is it encoded.
    ''' </summary>
    Private Sub RenderCalendarCell(ByVal writer As HtmlTextWriter, ByVal style As TableItemStyle, ByVal text As String, ByVal hasButton As Boolean, ByVal eventArgument As String)
      Dim color As Color

      style.AddAttributesToRender(writer, Me)
      writer.RenderBeginTag(HtmlTextWriterTag.Td)

      If hasButton Then
        color = style.ForeColor
        writer.Write("<a href=""")

        writer.Write(Me.Page.ClientScript.GetPostBackClientHyperlink(Me, eventArgument))

        writer.Write(""" style=""color:")
        writer.Write(IIf(color.IsEmpty = False, ColorTranslator.ToHtml(color), DefaultButtonColorText))
        writer.Write(""">")
        ' The text is written raw, so the default "&gt;&gt;" displays as ">>".
        writer.Write(text)
        writer.Write("</a>")
      Else
        writer.Write(text)
      End If

      writer.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Restores the year settings after the base state, passing the declared defaults as fallbacks
    ''' for each key.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Me._PrevYearText = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "PY", Calendar.DEFAULT_PrevYearText)
      Me._NextYearText = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "NY", Calendar.DEFAULT_NextYearText)
      Me._ShowNextPrevYear = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetBoolean(Me.ViewState, "SN", True)
      Me._NextPrevYearIncrement = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetInt32(Me.ViewState, "NP", Calendar.DEFAULT_NextPrevYearIncrement)
    End Sub

    ''' <summary>
    ''' The year settings are written into ViewState before the base call, so they are part of the
    ''' state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "PY", Me._PrevYearText, Calendar.DEFAULT_PrevYearText)
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "NY", Me._NextYearText, Calendar.DEFAULT_NextYearText)
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "SN", Me._ShowNextPrevYear, True)
      BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "NP", Me._NextPrevYearIncrement, Calendar.DEFAULT_NextPrevYearIncrement)

      Return MyBase.SaveViewState()
    End Function

#End Region

  End Class


End Namespace
