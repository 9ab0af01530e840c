<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_edit" %>
<html>
<head><title>修改招聘信息</title></head>
<body>
<p>公司联系人：<%= Server.HtmlEncode("" & Rs("M_Name").Value) %>　E-mail：<%= Server.HtmlEncode("" & Rs("M_Email").Value) %>　电话：<%= Server.HtmlEncode("" & Rs("M_Tel").Value) %></p>
<form name="work" method="post" action="User_work_edit.aspx?id=<%= wRs("id").Value %>">
<input type="hidden" name="send" value="add" />
<table>
<tr><td>招聘职位</td><td><input type="text" name="job" value="<%= Server.HtmlEncode("" & wRs("job").Value) %>" /></td></tr>
<tr><td>招聘人数</td><td><input type="text" name="zpnum" value="<%= Server.HtmlEncode("" & wRs("zpnum").Value) %>" /></td></tr>
<tr><td>工作类型</td><td><input type="text" name="jobtypes" value="<%= Server.HtmlEncode("" & wRs("jobtypes").Value) %>" /></td></tr>
<tr><td>性别要求</td><td><input type="text" name="sexs" value="<%= Server.HtmlEncode("" & wRs("sexs").Value) %>" /></td></tr>
<tr><td>年龄要求</td><td><input type="text" name="nianlings" value="<%= Server.HtmlEncode("" & wRs("nianlings").Value) %>" /></td></tr>
<tr><td>学历要求</td><td><input type="text" name="edus" value="<%= Server.HtmlEncode("" & wRs("edus").Value) %>" /></td></tr>
<tr><td>专业要求</td><td><input type="text" name="zyes" value="<%= Server.HtmlEncode("" & wRs("zyes").Value) %>" /></td></tr>
<tr><td>婚姻状况</td><td><input type="text" name="marrys" value="<%= Server.HtmlEncode("" & wRs("marrys").Value) %>" /></td></tr>
<tr><td>月薪</td><td><input type="text" name="moneys" value="<%= Server.HtmlEncode("" & wRs("moneys").Value) %>" /></td></tr>
<tr><td>外语要求</td><td><input type="text" name="languages" value="<%= Server.HtmlEncode("" & wRs("languages").Value) %>" /></td></tr>
<tr><td>计算机水平</td><td><input type="text" name="computers" value="<%= Server.HtmlEncode("" & wRs("computers").Value) %>" /></td></tr>
<tr><td>普通话</td><td><input type="text" name="pthuas" value="<%= Server.HtmlEncode("" & wRs("pthuas").Value) %>" /></td></tr>
<tr><td>户口所在地</td><td><input type="text" name="hkas" value="<%= Server.HtmlEncode("" & wRs("hkas").Value) %>" /></td></tr>
<tr><td>现居住地</td><td><input type="text" name="hkbs" value="<%= Server.HtmlEncode("" & wRs("hkbs").Value) %>" /></td></tr>
<tr><td>食宿</td><td><input type="text" name="shisus" value="<%= Server.HtmlEncode("" & wRs("shisus").Value) %>" /></td></tr>
<tr><td>有效期(天)</td><td><input type="text" name="youxiaos" value="<%= Server.HtmlEncode("" & wRs("youxiaos").Value) %>" /></td></tr>
<tr><td>工作地点</td><td><input type="text" name="city" value="<%= Server.HtmlEncode("" & wRs("gzdd").Value) %>" /> 或国家 <input type="text" name="country1" /></td></tr>
<tr><td>职位描述</td><td><textarea name="zptext" rows="8" cols="60"><%= Server.HtmlEncode("" & wRs("zptext").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
