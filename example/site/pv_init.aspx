<%@ Page Language="C#" %>
<html>
<body>
<h1>pv_init</h1>
<ul>
<% foreach (string key in Request.QueryString) { %>
<li><%= Server.HtmlEncode(key) %> = <%= Server.HtmlEncode(Request.QueryString[key]) %></li>
<% } %>
</ul>
</body>
</html>
