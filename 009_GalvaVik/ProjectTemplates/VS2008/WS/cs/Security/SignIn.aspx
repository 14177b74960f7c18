<%@ Page Language="C#" AutoEventWireup="false" CodeFile="SignIn.aspx.cs" Inherits="Security_SignIn" %>
<html>
<head runat="server"><title>Sign In</title></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="Message" runat="server" EnableViewState="false" />
<table>
<tr><td>User name</td><td><asp:TextBox ID="UserName" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="Password" runat="server" TextMode="Password" /></td></tr>
</table>
<asp:Button ID="SignInButton" runat="server" Text="Sign In" />
</form>
</body>
</html>
