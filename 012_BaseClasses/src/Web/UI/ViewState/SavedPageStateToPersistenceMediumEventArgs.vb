Imports System

Namespace Web.UI.ViewState
   ''' <summary>
   ''' Describes the state needed after a page state is stored in a persistence medium.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class SavedPageStateToPersistenceMediumEventArgs
	  Inherits EventArgs

	  ''' <summary>
	  ''' Object, because view state and control state together form an arbitrary graph.
	  ''' </summary>
	  Private _ViewState As Object

	  ''' <summary>
	  ''' Returns the page state to the subscribers of this event.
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
		 ' Plain EventArgs with no Cancel, because the state has already been stored.
		 MyBase.New()
		 Me.ViewState = viewState
	  End Sub

   End Class
End Namespace
