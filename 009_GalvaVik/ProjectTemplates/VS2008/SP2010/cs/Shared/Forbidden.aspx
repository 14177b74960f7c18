<%@ Page Language="C#" %>
<%-- The page a signed-in user without the role a page requires is sent to (the ForbiddenPageUrl application setting's default). --%>
<!DOCTYPE html>
<html>
<head runat="server">
  <meta charset="utf-8" />
  <title>Forbidden</title>
</head>
<body>
  <h1>Forbidden</h1>
  <p>You are signed in, but you do not have a role this page requires.</p>
</body>
</html>
