<%@ Page Language="C#" AutoEventWireup="false" CodeFile="SignOut.aspx.cs" Inherits="Security_SignOut" %>
<html>
<head runat="server"><title>Sign Out</title></head>
<body>
<form id="Form1" runat="server">
You have signed out. <asp:HyperLink ID="SignInLink" runat="server" Text="Sign in again" />
</form>
</body>
</html>
