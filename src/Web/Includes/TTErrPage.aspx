<%@ Page Language="C#" %>
<html>
<head><title>Error</title></head>
<body>
<h3>The request could not be completed</h3>
<p id="ErrMsg"><%= Server.HtmlEncode(Convert.ToString(Session["TTErrMsg"])) %></p>
<p><a href="/UI_login.aspx">Sign in</a></p>
</body>
</html>
