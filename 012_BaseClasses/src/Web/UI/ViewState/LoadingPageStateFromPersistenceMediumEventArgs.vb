Imports System
Imports System.ComponentModel

Namespace Web.UI.ViewState
   ''' <summary>
   ''' Describes the state needed when a page state will be loaded from a page-state persistence medium, 
   ''' such as a file system or a database.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class LoadingPageStateFromPersistenceMediumEventArgs
	  Inherits CancelEventArgs

	  ''' <summary>
	  ''' Settable, so a handler can substitute the state that is to be loaded.
	  ''' </summary>
	  Private _ViewState As Object

	  ''' <summary>
	  ''' Exposes the page state containing view state and control state to the subscribers of this event.
	  ''' </summary>
	  ''' <value></value>
	  ''' <remarks></remarks>
	  Public Property ViewState() As Object
		 Get
			Return Me._ViewState
		 End Get
		 Set(ByVal value As Object)
			Me._ViewState = value
		 End Set
	  End Property

	  ''' <summary>
	  ''' Initializes the arguments.
	  ''' </summary>
	  ''' <param name="cancel"></param>
	  ''' <param name="viewState"></param>
	  ''' <remarks></remarks>
	  Public Sub New(ByVal cancel As Boolean, ByVal viewState As Object)
		 ' Cancel comes from CancelEventArgs and starts at the value passed in.
		 MyBase.New(cancel)
		 Me.ViewState = viewState
	  End Sub

   End Class
End Namespace
