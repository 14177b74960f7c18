' String snippets of VB and C# source used to build expressions for today's date, date and time,
' the current user ID, or a URL query value.
#Region "Namespaces"

Imports System
Imports System.Web.UI.WebControls
Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAF

#Region "Member Variables and Properties"

		Friend Const TextStr As String = "Text"
		Friend Const TodaysDateStr As String = "DateTime.Now.ToShortDateString()"
		Friend Const TodaysDateTimeStr As String = "DateTime.Now.ToString()"
		Friend Const LoggedInUserIDStr As String = "BaseClasses.Utils.SecurityControls.GetCurrentUserID()"
		Friend Const SVDBLoggedInUserNameStr As String = "BaseClasses.Utils.SecurityControls.GetCurrentUserID()"
		''' <summary>
		''' The start and end pieces wrap a parameter name: the VB start plus id plus the VB end
		''' gives Me.Page.Request.QueryString("id"), and the C# pair gives
		''' this.Page.Request.QueryString["id"].
		''' </summary>
		Friend Const VBURLQueryStr As String = "Me.Page.Request.QueryString("""
		Friend Const VBURLQueryEndStr As String = """)"
		Friend Const CSharpURLQueryStr As String = "this.Page.Request.QueryString["""
		Friend Const CSharpURLQueryEndStr As String = """]"

#End Region
	End Class
End Namespace
