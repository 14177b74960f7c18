Option Strict On
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Globalization

Namespace Web.UI.WebControls

   ''' <summary>
   ''' Validators read Value, which LoadPostData fills from the posted field.
   ''' </summary>
   <ValidationProperty("Value"), ToolboxData("<{0}:HtmlInputFile runat=server></{0}:HtmlInputFile>")> _
   Public Class HtmlInputFile
	  Inherits HtmlInputControl
	  Implements IPostBackDataHandler

	  Private _HtmlAttributes As AttributeCollectionWrapper

	  ''' <summary>
	  ''' Provides a strongly-typed version of the Attributes collection
	  ''' that is fully compatible with HTML attributes.
	  ''' </summary>
	  Public ReadOnly Property HtmlAttributes() As AttributeCollectionWrapper
		 Get
			' This allows old feature ASP.NET pages to add or remove Html
			' attributes in the new feature HTML controls. This prevents 
			' us getting runtime errors when running old feature code.
			If IsNothing(Me._HtmlAttributes) Then
			   ' Built over Attributes once and reused on later calls.
			   Me._HtmlAttributes = New AttributeCollectionWrapper(Me.Attributes)
			End If
			Return Me._HtmlAttributes
		 End Get
	  End Property

	  ''' <summary>
	  ''' Types, separated by commas, that the control should accept. Maps to the accept attribute..
	  ''' </summary>
	  <DefaultValue(""), Category("Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	  Public Property Accept() As String
		 Get

			' A missing attribute reads as "", matching DefaultValue("").
			Dim attributeValue As String = Me.Attributes.Item("accept")
			If attributeValue Is Nothing Then
			   Return ""
			End If
			Return attributeValue

		 End Get
		 Set(ByVal Value As String)
			' "" is mapped to Nothing so no empty accept attribute is rendered.
			Me.Attributes("accept") = HtmlInputFile.MapStringAttributeToString(Value)
		 End Set
	  End Property

	  ''' <summary>
	  ''' The maximum number of characters that can be entered in the text box. Maps to the maxlength attribute..
	  ''' </summary>
	  <DefaultValue(""), Category("Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	  Public Property MaxLength() As Integer
		 Get

			Dim attributeValue As String = Me.Attributes.Item("maxlength")
			If attributeValue Is Nothing Then
			   ' -1 means not set. Setting -1 removes the attribute, so the value round-trips.
			   Return -1
			End If
			' Parsed with the invariant culture because the setter writes invariant digits.
			Return Integer.Parse(attributeValue, CultureInfo.InvariantCulture)

		 End Get
		 Set(ByVal Value As Integer)
			Me.Attributes("maxlength") = HtmlInputFile.MapIntegerAttributeToString(Value)
		 End Set
	  End Property

	  ''' <summary>
	  ''' The file posted for this control.
	  ''' </summary>
	  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue(""), Category("Default")> _
	  Public Overridable ReadOnly Property PostedFile() As HttpPostedFile
		 Get
			' The upload is looked up by the rendered name. The result is Nothing when no file
			' field with that name was posted.
			Return Me.Context.Request.Files(Me.RenderedNameAttribute)
		 End Get
	  End Property

	  ''' <summary>
	  ''' The width of the text box, in characters. Maps to the size attribute.
	  ''' </summary>
	  <Category("Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")> _
	  Public Property Size() As Integer
		 Get

			Dim attributeValue As String = Me.Attributes.Item("size")
			If attributeValue Is Nothing Then
			   ' Same -1 "not set" convention as MaxLength.
			   Return -1
			End If
			Return Integer.Parse(attributeValue)

		 End Get
		 Set(ByVal Value As Integer)
			Me.Attributes("size") = HtmlInputFile.MapIntegerAttributeToString(Value)
		 End Set
	  End Property

	  Public Sub New()
		 ' Renders as an input of type "file".
		 MyBase.New("file")

	  End Sub

	  Protected Overridable Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements System.Web.UI.IPostBackDataHandler.LoadPostData

		 ' If the key was posted more than once, only the first value is used.
		 Dim postedValues As String() = postCollection.GetValues(postDataKey)
		 Dim currentValue As String = Nothing
		 If postedValues IsNot Nothing Then currentValue = postedValues(0)
		 ' We need to control the Value attribute sent back to the client 
		 ' because for security reasons files can only be uploaded to the 
		 ' server if the user selects them in the browser.
		 If Not currentValue Is Nothing Then
			' Since we cannot control this on the client, we will
			' cache it on this control so that if a control creator 
			' requires this value, he or she can access it.
			Me.Value = currentValue
		 End If

		 ' Returning False means RaisePostDataChangedEvent is never called for this control.
		 Return False

	  End Function

	  ''' <summary>
	  ''' Since an <c>INPUT type="file"</c> does not send events when it undergoes data changes, this
	  ''' method does nothing.
	  ''' </summary>
	  ''' <remarks></remarks>
	  Protected Overridable Sub IPostBackDataHandler_RaisePostDataChangedEvent() Implements System.Web.UI.IPostBackDataHandler.RaisePostDataChangedEvent

	  End Sub

	  Friend ReadOnly Property RenderedNameAttribute() As String
		 Get
			' PostedFile depends on this matching the name the browser posts back.
			Return Me.Name ' Default method to get the name.
		 End Get
	  End Property

	  Friend Shared Function MapStringAttributeToString(ByVal s As String) As String
		 ' Nothing passes through unchanged. Only "" is mapped to Nothing.
		 If s IsNot Nothing AndAlso s.Length = 0 Then
			Return Nothing 'so that it doesn't render attribute
		 End If
		 Return s
	  End Function

	  Friend Shared Function MapIntegerAttributeToString(ByVal n As Integer) As String
		 ' -1 is reserved for "unset", so it can never be rendered as a real value.
		 If n = -1 Then
			Return Nothing 'so that it doesn't render attribute
		 End If
		 ' Invariant formatting keeps the text readable by the invariant parse in the getter.
		 Return n.ToString(NumberFormatInfo.InvariantInfo)
	  End Function

   End Class

End Namespace
