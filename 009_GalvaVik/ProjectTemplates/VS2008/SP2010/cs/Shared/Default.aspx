<%@ Page Language="C#" %>
<%-- The start page an application has while none is set (the DefaultPageUrl application setting's default): the application's name. --%>
<!DOCTYPE html>
<html>
<head runat="server">
  <meta charset="utf-8" />
  <title>{ProjectTemplate}</title>
</head>
<body>
  <h1>{ProjectTemplate}</h1>
</body>
</html>
