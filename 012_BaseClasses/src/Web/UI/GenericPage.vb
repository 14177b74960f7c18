Imports System
Imports System.Diagnostics

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

''' <summary>
''' Page base that data-binds the whole page once, on the first request. Postbacks rely on view
''' state, or on user controls rebinding themselves in PreRender.
''' </summary>
Public Class GenericPage
    Inherits BaseClasses.Web.UI.BasePage

#Region " Web Form Designer Generated Code "

   'NOTE: The following procedure is required by the Web Form Designer
   'Do not modify it using the code editor.
   <DebuggerStepThrough()> _
   Private Sub InitializeComponent()

   End Sub

   Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
   End Sub

#End Region

#Region "Add handlers for events raised by Form controls."

#End Region

#Region "Add handlers for events raised by Field controls."

#End Region

   Protected Overridable Sub Page_Load_DataBind(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      If Not Me.IsPostBack Then
         ' Binding again on postback would re-evaluate binding expressions and overwrite the
         ' values the user posted.
         Me.Page.DataBind() ' Do this only once.
      End If
   End Sub

End Class

End Namespace
