<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_register" %>
<html>
<head><title>求职简历 第一步：个人资料</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<form method="post" action="register.aspx<% If modify Then %>?modify=true<% End If %>">
<table border="1">
<tr><td>姓名</td><td><input type="text" name="iname" value="<%= htmlencode2(rs("iname").Value) %>" /></td><td>性别</td><td><input type="text" name="sex" value="<%= htmlencode2(rs("sex").Value) %>" /></td></tr>
<tr><td>出生日期</td><td><input type="text" name="bday" value="<%= htmlencode2(rs("bday").Value) %>" /></td><td>年龄</td><td><input type="text" name="nianling" value="<%= htmlencode2(rs("nianling").Value) %>" /></td></tr>
<tr><td>身份证号</td><td><input type="text" name="code" value="<%= htmlencode2(rs("code").Value) %>" /></td><td>民族</td><td><input type="text" name="mzhu" value="<%= htmlencode2(rs("mzhu").Value) %>" /></td></tr>
<tr><td>国籍</td><td><input type="text" name="guoji" value="<%= htmlencode2(rs("guoji").Value) %>" /></td><td>照片</td><td><input type="text" name="pic" value="<%= htmlencode2(rs("pic").Value) %>" /></td></tr>
<tr><td>身高</td><td><input type="text" name="shengao" value="<%= htmlencode2(rs("shengao").Value) %>" /></td><td>体重</td><td><input type="text" name="tizhong" value="<%= htmlencode2(rs("tizhong").Value) %>" /></td></tr>
<tr><td>婚姻</td><td><input type="text" name="marry" value="<%= htmlencode2(rs("marry").Value) %>" /></td><td>政治面貌</td><td><input type="text" name="zzmm" value="<%= htmlencode2(rs("zzmm").Value) %>" /></td></tr>
<tr><td>户口所在地</td><td><input type="text" name="hka" value="<%= htmlencode2(rs("hka").Value) %>" /></td><td>户口类别</td><td><input type="text" name="hkb" value="<%= htmlencode2(rs("hkb").Value) %>" /></td></tr>
<tr><td>学历</td><td><input type="text" name="edu" value="<%= htmlencode2(rs("edu").Value) %>" /></td><td>第二学历</td><td><input type="text" name="edus" value="<%= htmlencode2(rs("edus").Value) %>" /></td></tr>
<tr><td>毕业学校</td><td><input type="text" name="school" value="<%= htmlencode2(rs("school").Value) %>" /></td><td>毕业日期</td><td><input type="text" name="byday" value="<%= htmlencode2(rs("byday").Value) %>" /></td></tr>
<tr><td>专业</td><td><input type="text" name="zye" value="<%= htmlencode2(rs("zye").Value) %>" /></td><td>第二专业</td><td><input type="text" name="zyes" value="<%= htmlencode2(rs("zyes").Value) %>" /></td></tr>
<tr><td>专业名称</td><td><input type="text" name="zym" value="<%= htmlencode2(rs("zym").Value) %>" /></td><td>专业描述</td><td><input type="text" name="zyms" value="<%= htmlencode2(rs("zyms").Value) %>" /></td></tr>
<tr><td>职称</td><td colspan="3"><input type="text" name="zcheng" value="<%= htmlencode2(rs("zcheng").Value) %>" /></td></tr>
</table>
<input type="submit" value="下一步" />
</form>
</body>
</html>
<% Page_Loaded() %>
