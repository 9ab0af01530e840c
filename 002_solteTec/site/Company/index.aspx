<%@ Page Language="VB" %>
<html>
<head><title>企业大全</title></head>
<body>
<h3>企业大全</h3>
<form method="get" action="search.aspx">
<input type="text" name="keyword" /> <input type="submit" value="搜索企业" />
</form>
<h4>行业分类</h4>
<table><tr>
<% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder,id")
Do While Not bc.EOF %><td><a href="<%= GetListUrl(bc("id").Value) %>"><%= bc("PBC_name").Value %></a></td><% bc.MoveNext() : Loop : bc.Close() %>
</tr></table>
<h4>最新加入企业</h4>
<%= CreateNewCompany(10) %>
<h4>推荐企业</h4>
<%= CreateCompanyTuiJian(10) %>
<h4>企业列表</h4>
<%= CreateCompany(False, Nothing, 10) %>
</body>
</html>
<% DBMS.Close() %>
