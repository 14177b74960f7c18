Imports System

Namespace Web.UI.ViewState
   ''' <summary>
   ''' Describes the state needed when a page state is completely loaded from a page-state persistence medium, 
   ''' such as a file system or a database.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class LoadedPageStateFromPersistenceMediumEventArgs
	  Inherits EventArgs

	  ''' <summary>
	  ''' Typed as Object because view state and control state together form an arbitrary graph.
	  ''' Handlers can replace it through the setter.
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
	  ''' <param name="viewState"></param>
	  ''' <remarks></remarks>
	  Public Sub New(ByVal viewState As Object)
		 ' No Cancel here, unlike the loading arguments, because the load has already completed.
		 MyBase.New()
		 Me.ViewState = viewState
	  End Sub

   End Class

End Namespace
