<%@ Page Language="C#" MasterPageFile="../Master Pages/Blank.master" Title="{ProjectTemplate}" %>
<%-- The start page an application has while none is set (the DefaultPageUrl application setting's default): the application's name, on the master every generated page is on. --%>
<asp:Content ContentPlaceHolderID="PageSection" runat="server">
  <h1>{ProjectTemplate}</h1>
</asp:Content>
