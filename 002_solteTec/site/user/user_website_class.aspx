<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_class" %>
<html>
<head><title>栏目名称</title></head>
<body>
<p><a href="user_website_config.aspx">网站设置</a> <a href="user_website_style.aspx">网站模板</a> <a href="user_website_class.aspx">栏目名称</a> <a href="user_website_link.aspx">友情链接</a> <a href="user_honor_list.aspx">荣誉证书</a> <a href="User_company_html.aspx">生成网站</a></p>
<form name="class" method="post" action="user_website_class.aspx">
<input type="hidden" name="send" value="isok" />
<table>
<tr><td>栏目1</td><td><input type="text" name="Iyn_name01" value="<%= Server.HtmlEncode("" & rsc("Iyn_name01").Value) %>" /></td></tr>
<tr><td>栏目2</td><td><input type="text" name="Iyn_name02" value="<%= Server.HtmlEncode("" & rsc("Iyn_name02").Value) %>" /></td></tr>
<tr><td>栏目3</td><td><input type="text" name="Iyn_name03" value="<%= Server.HtmlEncode("" & rsc("Iyn_name03").Value) %>" /></td></tr>
<tr><td>栏目4</td><td><input type="text" name="Iyn_name04" value="<%= Server.HtmlEncode("" & rsc("Iyn_name04").Value) %>" /></td></tr>
<tr><td>栏目5</td><td><input type="text" name="Iyn_name05" value="<%= Server.HtmlEncode("" & rsc("Iyn_name05").Value) %>" /></td></tr>
<tr><td>栏目6</td><td><input type="text" name="Iyn_name06" value="<%= Server.HtmlEncode("" & rsc("Iyn_name06").Value) %>" /></td></tr>
<tr><td>栏目7</td><td><input type="text" name="Iyn_name07" value="<%= Server.HtmlEncode("" & rsc("Iyn_name07").Value) %>" /></td></tr>
<tr><td>栏目8</td><td><input type="text" name="Iyn_name08" value="<%= Server.HtmlEncode("" & rsc("Iyn_name08").Value) %>" /></td></tr>
<tr><td>栏目9</td><td><input type="text" name="Iyn_name09" value="<%= Server.HtmlEncode("" & rsc("Iyn_name09").Value) %>" /></td></tr>
<tr><td>栏目10</td><td><input type="text" name="Iyn_name10" value="<%= Server.HtmlEncode("" & rsc("Iyn_name10").Value) %>" /></td></tr>
<tr><td>论坛</td><td><input type="text" name="IYN_bbs" value="<%= Server.HtmlEncode("" & rsc("IYN_bbs").Value) %>" /></td></tr>
<tr><td>商店</td><td><input type="text" name="IYN_shopname" value="<%= Server.HtmlEncode("" & rsc("IYN_shopname").Value) %>" /></td></tr>
<tr><td>拍卖</td><td><input type="text" name="IYN_c2c" value="<%= Server.HtmlEncode("" & rsc("IYN_c2c").Value) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
