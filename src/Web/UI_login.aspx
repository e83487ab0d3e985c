<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI_login" %>
<html>
<head><title>Sign in</title></head>
<body>
<h3>Sign in</h3>
<form method="post" action="/UI_login.aspx">
  <label for="UsrId">User ID</label> <input type="text" id="UsrId" name="UsrId" />
  <label for="Pwd">Password</label> <input type="password" id="Pwd" name="Pwd" />
  <input type="submit" id="btnSignIn" value="Sign in" />
</form>
<p id="pMsg" runat="server"></p>
<div id="divMenu" runat="server">
  <h3>Menu</h3>
  <p id="pUsr" runat="server"></p>
  <ul id="ulMenu" runat="server"></ul>
</div>
</body>
</html>
