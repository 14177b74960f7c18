Imports System
Imports System.ComponentModel

Namespace Web.UI.ViewState
   ''' <summary>
   ''' Describes the state needed before a page state is stored in a persistence medium.
   ''' </summary>
   ''' <remarks></remarks>
   Public Class SavingPageStateToPersistenceMediumEventArgs
	  Inherits CancelEventArgs

	  ''' <summary>
	  ''' Settable, so a handler can replace the state before it is stored.
	  ''' </summary>
	  Private _ViewState As Object

	  ''' <summary>
	  ''' Exposes the page state before it is stored in a persistence medium.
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
		 ' Unlike the saved arguments, this carries Cancel, starting at the value passed in.
		 MyBase.New(cancel)
		 Me.ViewState = viewState
	  End Sub

   End Class

End Namespace
