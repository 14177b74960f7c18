Option Strict On
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Web.UI.ViewState
   ''' <summary>
   ''' Describes the state needed when the postback mode of the page is being determined.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class DeterminingPostBackModeEventArgs
	  Inherits CancelEventArgs

	  ''' <summary>
	  ''' Settable, so handlers can swap in a different collection, not just change the one given.
	  ''' </summary>
	  Private _Output As NameValueCollection

	  ''' <summary>
	  ''' Holds information for all controls wishing to subscribe to the DeterminingPostBackMode event.
	  ''' </summary>
	  ''' <value></value>
	  ''' <remarks></remarks>
	  Public Property Output() As NameValueCollection
		 Get
			Return Me._Output
		 End Get
		 Set(ByVal value As NameValueCollection)
			Me._Output = value
		 End Set
	  End Property

	  ''' <summary>
	  ''' Initializes the arguments.
	  ''' </summary>
	  ''' <param name="cancel"></param>
	  ''' <param name="output"></param>
	  ''' <remarks></remarks>
	  Public Sub New(ByVal cancel As Boolean, ByVal output As NameValueCollection)
		 ' Cancel comes from CancelEventArgs and starts at the value passed here. Output is stored
		 ' as given, Nothing included.
		 MyBase.New(cancel)
		 Me.Output = output
	  End Sub

   End Class

End Namespace
