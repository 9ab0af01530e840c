<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_company_modi" %>
<% Dim tel() As String = Split("" & rs_power("M_Tel").Value & "--", "-") %>
<html>
<head><title>修改公司资料</title></head>
<body>
<form name="modi" method="post" action="user_company_modi.aspx">
<input type="hidden" name="send" value="mod" />
<input type="hidden" name="Strpower" value="<%= rs_power("M_Habitus").Value %>" />
<table>
<tr><th colspan="2">个人信息</th></tr>
<tr><td>会员名</td><td><%= Server.HtmlEncode("" & rs_power("M_userid").Value) %></td></tr>
<tr><td>姓名</td><td><input type="text" name="M_Name" value="<%= Server.HtmlEncode("" & rs_power("M_Name").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="M_Email" value="<%= Server.HtmlEncode("" & rs_power("M_Email").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_Tel" size="4" value="<%= Server.HtmlEncode(tel(0)) %>" />-<input type="text" name="M_TelB" size="4" value="<%= Server.HtmlEncode(tel(1)) %>" />-<input type="text" name="M_TelC" value="<%= Server.HtmlEncode(tel(2)) %>" /></td></tr>
<tr><td>国家</td><td><input type="text" name="country1" value="<%= Server.HtmlEncode("" & rs_power("M_Country").Value) %>" /></td></tr>
<tr><td>省份</td><td><input type="text" name="province" value="<%= Server.HtmlEncode("" & rs_power("M_Province").Value) %>" /></td></tr>
<tr><td>城市</td><td><input type="text" name="city" value="<%= Server.HtmlEncode("" & rs_power("M_City").Value) %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_Adder" value="<%= Server.HtmlEncode("" & rs_power("M_Adder").Value) %>" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="M_Zipcode" value="<%= Server.HtmlEncode("" & rs_power("M_Zipcode").Value) %>" /></td></tr>
<tr><td>传真</td><td><input type="text" name="M_Fax" value="<%= Server.HtmlEncode("" & rs_power("M_Fax").Value) %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="M_Combined" value="<%= Server.HtmlEncode("" & rs_power("M_Combined").Value) %>" /></td></tr>
<tr><td>接收邮件</td><td><input type="checkbox" name="M_SendToMe" value="1" <% If "" & rs_power("M_SendToMe").Value = "1" Then %>checked="checked"<% End If %> /></td></tr>
<tr><th colspan="2">公司信息</th></tr>
<tr><td>公司页面</td><td><a href="../Company/detail.aspx?Id=<%= rs_power("Cid").Value %>" target="_blank">查看我的公司页面</a></td></tr>
<tr><td>公司名称</td><td><input type="text" name="C_Name" value="<%= Server.HtmlEncode("" & Rs("C_Name").Value) %>" /></td></tr>
<tr><td>所在地区</td><td><input type="text" name="C_Cy" value="<%= Server.HtmlEncode("" & Rs("C_Cy").Value) %>" /></td></tr>
<tr><td>经营模式</td><td><input type="text" name="C_Mode" value="<%= Server.HtmlEncode("" & Rs("C_Mode").Value) %>" /></td></tr>
<tr><td>所属行业</td><td>
<% Do While Not sRs.EOF %><%= sRs("PBC_name").Value %> / <%= sRs("PSC_name").Value %><br /><% sRs.MoveNext : Loop %>
<select name="C_ProductssClas2" multiple="multiple" size="6">
<option value="0|0" <% If InStr("" & Rs("C_ProductsSClas").Value, ",0,") > 0 OrElse AppFun.IsNull(Rs("C_ProductsSClas").Value) Then %>selected="selected"<% End If %>>（未选行业）</option>
<% Dim cls = DBMS.Execute("Select s.id as sid,s.PSC_name,b.id as bid,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by b.id,s.id")
Do While Not cls.EOF %>
<option value="<%= cls("bid").Value %>|<%= cls("sid").Value %>" <% If InStr("" & Rs("C_ProductsSClas").Value, "," & cls("sid").Value & ",") > 0 Then %>selected="selected"<% End If %>><%= cls("PBC_name").Value %> / <%= cls("PSC_name").Value %></option>
<% cls.MoveNext : Loop : cls.Close() %>
</select></td></tr>
<tr><td>主营产品</td><td><input type="text" name="C_PurveyProducts" value="<%= Server.HtmlEncode("" & Rs("C_PurveyProducts").Value) %>" /></td></tr>
<tr><td>采购产品</td><td><input type="text" name="C_BuyProducts" value="<%= Server.HtmlEncode("" & Rs("C_BuyProducts").Value) %>" /></td></tr>
<tr><td>员工人数</td><td><input type="text" name="C_PeopleCount" value="<%= Server.HtmlEncode("" & Rs("C_PeopleCount").Value) %>" /></td></tr>
<tr><td>年营业额</td><td><input type="text" name="C_Turnover" value="<%= Server.HtmlEncode("" & Rs("C_Turnover").Value) %>" /></td></tr>
<tr><td>法人代表</td><td><input type="text" name="C_CEO" value="<%= Server.HtmlEncode("" & Rs("C_CEO").Value) %>" /></td></tr>
<tr><td>成立时间</td><td><select name="C_CreateTimeY"><% WriteYearOptions() %></select>年<select name="C_CreateTimeM"><% WriteMonthOptions() %></select>月<select name="C_CreateTimeD"><% WriteDayOptions() %></select>日</td></tr>
<tr><td>认证</td><td><input type="text" name="C_Certificate" value="<%= Server.HtmlEncode("" & Rs("C_Certificate").Value) %>" /></td></tr>
<tr><td>注册资金</td><td><input type="text" name="C_RegFund" value="<%= Server.HtmlEncode("" & Rs("C_RegFund").Value) %>" /></td></tr>
<tr><td>公司标志</td><td><input type="text" name="C_logo" value="<%= Server.HtmlEncode("" & Rs("C_logo").Value) %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="C_Url" value="<%= Server.HtmlEncode("" & Rs("C_Url").Value) %>" /></td></tr>
<tr><td>职位</td><td><input type="text" name="C_jobs" value="<%= Server.HtmlEncode("" & Rs("C_jobs").Value) %>" /></td></tr>
<tr><td>OEM</td><td><select name="C_oem"><option value="否">否</option><option value="是" <% If "" & Rs("C_oem").Value = "是" Then %>selected="selected"<% End If %>>是</option></select></td></tr>
<tr><td>年产量</td><td><input type="text" name="C_output" value="<%= Server.HtmlEncode(Trim("" & Rs("C_output").Value)) %>" /> <input type="text" name="C_output1" size="6" /></td></tr>
<tr><td>厂房面积</td><td><input type="text" name="C_area" value="<%= Server.HtmlEncode("" & Rs("C_area").Value) %>" /></td></tr>
<tr><td>厂房</td><td><input type="text" name="C_workshop" value="<%= Server.HtmlEncode("" & Rs("C_workshop").Value) %>" /></td></tr>
<tr><td>公司简介</td><td><textarea name="C_Info" rows="6" cols="50"><%= Server.HtmlEncode("" & Rs("C_Info").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
