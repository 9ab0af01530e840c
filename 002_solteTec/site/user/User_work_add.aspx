<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_add" %>
<html>
<head><title>发布招聘信息</title></head>
<body>
<p>公司联系人：<%= Server.HtmlEncode("" & Rs("M_Name").Value) %>　E-mail：<%= Server.HtmlEncode("" & Rs("M_Email").Value) %>　电话：<%= Server.HtmlEncode("" & Rs("M_Tel").Value) %></p>
<form name="work" method="post" action="User_work_add.aspx">
<input type="hidden" name="send" value="add" />
<table>
<tr><td>招聘职位</td><td><input type="text" name="job" /></td></tr>
<tr><td>招聘人数</td><td><input type="text" name="zpnum" /></td></tr>
<tr><td>工作类型</td><td><input type="text" name="jobtypes" /></td></tr>
<tr><td>性别要求</td><td><input type="text" name="sexs" /></td></tr>
<tr><td>年龄要求</td><td><input type="text" name="nianlings" /></td></tr>
<tr><td>学历要求</td><td><input type="text" name="edus" /></td></tr>
<tr><td>专业要求</td><td><input type="text" name="zyes" /></td></tr>
<tr><td>婚姻状况</td><td><input type="text" name="marrys" /></td></tr>
<tr><td>月薪</td><td><input type="text" name="moneys" /></td></tr>
<tr><td>外语要求</td><td><input type="text" name="languages" /></td></tr>
<tr><td>计算机水平</td><td><input type="text" name="computers" /></td></tr>
<tr><td>普通话</td><td><input type="text" name="pthuas" /></td></tr>
<tr><td>户口所在地</td><td><input type="text" name="hkas" /></td></tr>
<tr><td>现居住地</td><td><input type="text" name="hkbs" /></td></tr>
<tr><td>食宿</td><td><input type="text" name="shisus" /></td></tr>
<tr><td>有效期(天)</td><td><input type="text" name="youxiaos" /></td></tr>
<tr><td>工作地点</td><td><input type="text" name="city" /> 或国家 <input type="text" name="country1" /></td></tr>
<tr><td>职位描述</td><td><textarea name="zptext" rows="8" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
