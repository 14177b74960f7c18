<%@ Page Language="C#" %>
<%-- The application's address: sends the browser on to the start page, the DefaultPageUrl application setting (Shared/Default.aspx while none is set). --%>
<script runat="server">
    protected void Page_Load(object sender, EventArgs e)
    {
        Response.Redirect(BaseClasses.Configuration.ApplicationSettings.Current.DefaultPageUrl);
    }
</script>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
</head>
<body>
</body>
</html>
