<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Admin_SQLTag_Edit" %>
<html>
<head><title>修改SQL标签</title></head>
<body>
<form method="post" action="Admin_SQLTag_Edit.aspx?id=<%= rs("ID").Value %>">
<table>
<tr><td>标签名</td><td><input type="text" name="T_NAME" readonly="readonly" value="<%= Server.HtmlEncode(Convert.ToString(rs("T_Name").Value)) %>" /></td></tr>
<tr><td>SQL语句</td><td><textarea name="T_SQL" id="T_SQL" rows="6" cols="90"><%= Server.HtmlEncode(Convert.ToString(rs("T_SQL").Value)) %></textarea><br />
参数（逗号分隔，对应 Input(0)、Input(1)…）<input type="text" id="args" /> <input type="button" value="获取字段" onclick="getFields();" /> <span id="fields"></span></td></tr>
<tr><td>HTML代码</td><td><textarea name="T_HTML" rows="12" cols="90"><%= Server.HtmlEncode(Convert.ToString(rs("T_HTML").Value)) %></textarea></td></tr>
<tr><td>语言</td><td><select name="T_Language">
<option value="VbAspx"<%= If(String.Compare(Convert.ToString(rs("T_Language").Value), "VbAspx", True) = 0, " selected", "") %>>VB（ASPX 格式）</option>
<option value="VbCode"<%= If(String.Compare(Convert.ToString(rs("T_Language").Value), "VbCode", True) = 0, " selected", "") %>>VB 代码</option>
<option value="CSharpCode"<%= If(String.Compare(Convert.ToString(rs("T_Language").Value), "CSharpCode", True) = 0, " selected", "") %>>C# 代码</option>
</select></td></tr>
<tr><td>状态</td><td><select name="IsUsable"><option value="1">可用</option><option value="0"<%= If(AppFun.IsTrue(rs("IsUsable").Value), "", " selected") %>>停用</option></select></td></tr>
<tr><td>说明</td><td><input type="text" name="T_Remark" size="60" value="<%= Server.HtmlEncode(Convert.ToString(rs("T_Remark").Value)) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存并编译" /> <a href="Admin_SQLTag.aspx">SQL标签管理</a></td></tr>
</table>
</form>
<script type="text/javascript">
function getFields() {
  var x = new XMLHttpRequest();
  x.open("POST", "Admin_SQLTag_GetFields.aspx", true);
  x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
  x.onreadystatechange = function () { if (x.readyState == 4) document.getElementById("fields").innerText = x.responseText; };
  x.send("sql=" + encodeURIComponent(document.getElementById("T_SQL").value) + "&args=" + encodeURIComponent(document.getElementById("args").value));
}
</script>
</body>
</html>
