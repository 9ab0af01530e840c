<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_manage_edit" %>
<html>
<head><title>修改会员资料</title></head>
<body>
<% If rsmember.EOF Then %>
<p>该会员不存在</p>
<% Else
   Dim v As Func(Of String, String) = Function(n) Server.HtmlEncode(Convert.ToString(rsmember(n).Value)) %>
<form method="post" action="Member_manage_edit.aspx?id=<%= Server.UrlEncode(Request("id")) %>">
<input type="hidden" name="send" value="ok" />
<input type="hidden" name="usertype" value="<%= Server.HtmlEncode(Convert.ToString(usertype)) %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<input type="hidden" name="Strurl" value="<%= Server.HtmlEncode(AppFun.IsNull(Request("Strurl"), "Member_manage.aspx")) %>" />
<input type="hidden" name="Strpower" value="<%= v("M_Habitus") %>" />
<input type="hidden" name="M_Userid" value="<%= v("M_Userid") %>" />
<table border="1">
<tr><th colspan="2">会员资料</th></tr>
<tr><td>会员名</td><td><%= v("M_Userid") %>（<%= AppFun.GetSeeNewsPurview(AppFun.IsNull(rsmember("M_Habitus").Value, 0)) %>）</td></tr>
<tr><td>密码</td><td><input type="text" name="M_Password" value="<%= v("M_Password") %>" />（不改请保留原值）</td></tr>
<tr><td>密码问题</td><td><input type="text" name="M_Question" value="<%= v("M_Question") %>" /></td></tr>
<tr><td>问题答案</td><td><input type="text" name="M_Key" value="<%= v("M_Key") %>" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="M_Name" value="<%= v("M_Name") %>" /></td></tr>
<tr><td>电子邮件</td><td><input type="text" name="M_Email" value="<%= v("M_Email") %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_Tel" value="<%= v("M_Tel") %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_Adder" value="<%= v("M_Adder") %>" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="M_Zipcode" value="<%= v("M_Zipcode") %>" /></td></tr>
<tr><td>传真</td><td><input type="text" name="M_Fax" value="<%= v("M_Fax") %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="M_Combined" value="<%= v("M_Combined") %>" /></td></tr>
<tr><td>接收邮件</td><td><input type="checkbox" name="M_SendToMe" value="1" <%= If(AppFun.IsNull(rsmember("M_SendToMe").Value, 0) = 1, "checked", "") %> /></td></tr>
<tr><th colspan="2">公司资料</th></tr>
<tr><td>公司名称</td><td><input type="text" name="C_Name" value="<%= v("C_Name") %>" /></td></tr>
<tr><td>经营行业</td><td><% GetCompanyBigClass() %> / <% GetCompanySmallClass() %></td></tr>
<tr><td>公司性质</td><td><input type="text" name="C_Cy" value="<%= v("C_Cy") %>" /></td></tr>
<tr><td>经营模式</td><td><input type="text" name="C_Mode" value="<%= v("C_Mode") %>" /></td></tr>
<tr><td>供应产品</td><td><input type="text" name="C_PurveyProducts" value="<%= v("C_PurveyProducts") %>" /></td></tr>
<tr><td>求购产品</td><td><input type="text" name="C_BuyProducts" value="<%= v("C_BuyProducts") %>" /></td></tr>
<tr><td>员工人数</td><td><input type="text" name="C_PeopleCount" value="<%= v("C_PeopleCount") %>" /></td></tr>
<tr><td>年营业额</td><td><input type="text" name="C_Turnover" value="<%= v("C_Turnover") %>" /></td></tr>
<tr><td>法人代表</td><td><input type="text" name="C_CEO" value="<%= v("C_CEO") %>" /></td></tr>
<tr><td>成立时间</td><td><input type="text" name="C_CreateTimeY" size="4" />年<input type="text" name="C_CreateTimeM" size="2" />月<input type="text" name="C_CreateTimeD" size="2" />日（<%= v("C_CreateTime") %>）</td></tr>
<tr><td>认证</td><td><input type="text" name="C_Certificate" value="<%= v("C_Certificate") %>" /></td></tr>
<tr><td>注册资金</td><td><input type="text" name="C_RegFund" value="<%= v("C_RegFund") %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="C_Url" value="<%= v("C_Url") %>" /></td></tr>
<tr><td>推荐属性</td><td><input type="text" name="C_unit" value="<%= v("C_Unit") %>" /></td></tr>
<tr><td>LOGO</td><td><input type="text" name="C_logo" value="<%= v("C_logo") %>" /></td></tr>
<tr><td>公司简介</td><td><textarea name="C_Info" rows="5" cols="60"><%= v("C_Info") %></textarea></td></tr>
<tr><td>网站模板</td><td><input type="text" name="C_mb" value="<%= v("C_mb") %>" /></td></tr>
<tr><td>网站标题</td><td><input type="text" name="C_webtitle" value="<%= v("C_webtitle") %>" /></td></tr>
<tr><td>网站关键字</td><td><input type="text" name="C_webkeyword" value="<%= v("C_webkeyword") %>" /></td></tr>
<tr><td>网站描述</td><td><input type="text" name="C_webdescription" value="<%= v("C_webdescription") %>" /></td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
