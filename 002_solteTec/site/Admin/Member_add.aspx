<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_add" %>
<html>
<head><title>添加会员</title></head>
<body>
<form method="post" action="Member_add.aspx">
<input type="hidden" name="send" value="isok" />
<table border="1">
<tr><th colspan="2">会员资料</th></tr>
<tr><td>会员名</td><td><input type="text" name="M_Userid" /> <a href="#" onclick="location='Member_add_check.aspx?u='+encodeURIComponent(document.forms[0].M_Userid.value);return false;">检查是否可用</a></td></tr>
<tr><td>密码</td><td><input type="password" name="M_Password" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="M_Name" /></td></tr>
<tr><td>电子邮件</td><td><input type="text" name="M_Email" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_Tel" size="4" />-<input type="text" name="M_TelB" size="4" />-<input type="text" name="M_TelC" size="10" /></td></tr>
<tr><td>国家/省/市</td><td><input type="text" name="country1" value="中国" /> <input type="text" name="province" /> <input type="text" name="city" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_Adder" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="M_Zipcode" /></td></tr>
<tr><td>传真</td><td><input type="text" name="M_Fax" /></td></tr>
<tr><td>手机</td><td><input type="text" name="M_Combined" /></td></tr>
<tr><th colspan="2">公司资料</th></tr>
<tr><td>公司名称</td><td><input type="text" name="C_Name" /></td></tr>
<tr><td>公司性质</td><td><input type="text" name="C_Cy" /></td></tr>
<tr><td>所属行业</td><td><select name="C_ProductssClas2" multiple="multiple" size="6">
<% Dim cls = DBMS.Execute("Select s.id as sid,s.PSC_name,b.id as bid,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by b.id,s.id")
Do While Not cls.EOF %>
<option value="<%= cls("bid").Value %>|<%= cls("sid").Value %>"><%= Server.HtmlEncode(Convert.ToString(cls("PBC_name").Value)) %> / <%= Server.HtmlEncode(Convert.ToString(cls("PSC_name").Value)) %></option>
<% cls.MoveNext : Loop : cls.Close() %>
</select></td></tr>
<tr><td>经营模式</td><td><input type="text" name="C_Mode" /></td></tr>
<tr><td>供应产品</td><td><input type="text" name="C_PurveyProducts" /></td></tr>
<tr><td>求购产品</td><td><input type="text" name="C_BuyProducts" /></td></tr>
<tr><td>员工人数</td><td><input type="text" name="C_PeopleCount" /></td></tr>
<tr><td>年营业额</td><td><input type="text" name="C_Turnover" /></td></tr>
<tr><td>法人代表</td><td><input type="text" name="C_CEO" /></td></tr>
<tr><td>成立时间</td><td><input type="text" name="C_CreateTime" /></td></tr>
<tr><td>认证</td><td><input type="text" name="C_Certificate" /></td></tr>
<tr><td>注册资金</td><td><input type="text" name="C_RegFund" /></td></tr>
<tr><td>网址</td><td><input type="text" name="C_Url" value="http://" /></td></tr>
<tr><td>OEM</td><td><input type="text" name="C_oem" /></td></tr>
<tr><td>公司简介</td><td><textarea name="C_Info" rows="5" cols="60"></textarea></td></tr>
</table>
<input type="submit" value="添加" />
</form>
</body>
</html>
<% Page_Loaded() %>
