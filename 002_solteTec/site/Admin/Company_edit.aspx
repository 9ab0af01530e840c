<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_edit" %>
<html>
<head><title>修改企业资料</title></head>
<body>
<% If Rs.EOF Then %>
<p>该企业不存在</p>
<% Else
   Dim v As Func(Of String, String) = Function(n) Server.HtmlEncode(Convert.ToString(Rs(n).Value)) %>
<form method="post" action="Company_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table border="1">
<tr><td>企业名称</td><td><input type="text" name="C_name" value="<%= v("C_Name") %>" /></td></tr>
<tr><td>所属行业</td><td><% WriteBigClass() %> / <% WriteSmallClass() %></td></tr>
<tr><td>公司性质</td><td><input type="text" name="C_cy" value="<%= v("C_Cy") %>" /></td></tr>
<tr><td>经营模式</td><td><input type="text" name="C_mode" value="<%= v("C_Mode") %>" /></td></tr>
<tr><td>供应产品</td><td><input type="text" name="C_PurveyProducts" value="<%= v("C_PurveyProducts") %>" /></td></tr>
<tr><td>求购产品</td><td><input type="text" name="C_buyProducts" value="<%= v("C_BuyProducts") %>" /></td></tr>
<tr><td>员工人数</td><td><input type="text" name="C_PeopleCount" value="<%= v("C_PeopleCount") %>" /></td></tr>
<tr><td>年营业额</td><td><input type="text" name="C_Turnover" value="<%= v("C_Turnover") %>" /></td></tr>
<tr><td>法人代表</td><td><input type="text" name="C_ceo" value="<%= v("C_CEO") %>" /></td></tr>
<tr><td>成立时间</td><td><input type="text" name="C_createTime" value="<%= v("C_CreateTime") %>" /></td></tr>
<tr><td>认证</td><td><input type="text" name="C_Certificate" value="<%= v("C_Certificate") %>" /></td></tr>
<tr><td>注册资金</td><td><input type="text" name="C_RegFund" value="<%= v("C_RegFund") %>" /></td></tr>
<tr><td>会员</td><td><input type="text" name="C_Userid" value="<%= v("C_Userid") %>" /></td></tr>
<tr><td>公司简介</td><td><textarea name="C_Info" rows="6" cols="60"><%= v("C_Info") %></textarea></td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
