<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Admin_site_config" %>
<html>
<head><title>网站信息配置</title></head>
<body>
<form name="form1" method="post" action="Admin_site_config.aspx">
<input type="hidden" name="Action" value="SaveConfig" />
<table>
<tr><td>网站名称</td><td><input type="text" name="C_cityname" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteName", "")) %>" /></td></tr>
<tr><td>网站简称</td><td><input type="text" name="C_citynamefw" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteNameFW", "")) %>" /></td></tr>
<tr><td>网站标题</td><td><input type="text" name="C_citytitle" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteTitle", "")) %>" /></td></tr>
<tr><td>网站地址</td><td><input type="text" name="C_cityurl" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteUrl", "")) %>" /></td></tr>
<tr><td>网站Logo</td><td><input type="text" name="C_citylogo" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteLogo", "")) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="C_keyword" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteKeyword", "")) %>" /></td></tr>
<tr><td>版本</td><td><input type="text" name="C_cityver" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteVer", "")) %>" /></td></tr>
<tr><td>二级域名后缀</td><td><input type="text" name="C_citydns" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteDns", "")) %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="C_cityaddress" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteAddress", "")) %>" /></td></tr>
<tr><td>客服QQ</td><td><input type="text" name="C_cityWebqq" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteWebQQ", "")) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="C_cityTel" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteTel", "")) %>" /></td></tr>
<tr><td>传真</td><td><input type="text" name="C_cityFax" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteFax", "")) %>" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="C_citypreson" value="<%= Server.HtmlEncode(AppConst.GetValue("SitePerson", "")) %>" /></td></tr>
<tr><td>论坛地址</td><td><input type="text" name="C_citybbs" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteBBS", "")) %>" /></td></tr>
<tr><td>备案号</td><td><input type="text" name="c_citymii" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteMII", "")) %>" /></td></tr>
<tr><td>邮件服务器</td><td><input type="text" name="C_emailserver" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteEmailServer", "")) %>" /></td></tr>
<tr><td>邮件帐号</td><td><input type="text" name="C_emailuser" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteEmailUser", "")) %>" /></td></tr>
<tr><td>邮件密码</td><td><input type="text" name="C_emailpass" value="<%= Server.HtmlEncode(AppConst.GetValue("SiteEmailPass", "")) %>" /></td></tr>
<tr><td>发布信息积分</td><td><input type="text" name="C_publish_info" value="<%= Server.HtmlEncode(AppConst.GetValue("C_Publish_Info", "")) %>" /></td></tr>
<tr><td>发布产品积分</td><td><input type="text" name="C_Publish_Products" value="<%= Server.HtmlEncode(AppConst.GetValue("C_Publish_Products", "")) %>" /></td></tr>
<tr><td>模板目录</td><td><input type="text" name="MBPath" value="<%= Server.HtmlEncode(AppConst.GetValue("MBPath", "")) %>" /></td></tr>
<tr><td>会员目录</td><td><input type="text" name="UserPath" value="<%= Server.HtmlEncode(AppConst.GetValue("UserPath", "")) %>" /></td></tr>
<tr><td>会员网站目录</td><td><input type="text" name="MemberPath" value="<%= Server.HtmlEncode(AppConst.GetValue("MemberPath", "")) %>" /></td></tr>
<tr><td>后台目录</td><td><input type="text" name="ManagePath" value="<%= Server.HtmlEncode(AppConst.GetValue("ManagePath", "")) %>" /></td></tr>
<tr><td>皮肤目录</td><td><input type="text" name="SkinPath" value="<%= Server.HtmlEncode(AppConst.GetValue("SkinPath", "")) %>" /></td></tr>
<tr><td>皮肤颜色</td><td><input type="text" name="SkinColor" value="<%= Server.HtmlEncode(AppConst.GetValue("SkinColor", "")) %>" /></td></tr>
<tr><td>SQL防注入正则</td><td><input type="text" name="ProtectSqlRegex" value="<%= Server.HtmlEncode(AppConst.GetValue("ProtectSqlRegex", "")) %>" /></td></tr>
<tr><td>信息数1</td><td><input type="text" name="Infonum01" value="<%= Server.HtmlEncode(AppConst.GetValue("Infonum01", "")) %>" /></td></tr>
<tr><td>信息数2</td><td><input type="text" name="Infonum02" value="<%= Server.HtmlEncode(AppConst.GetValue("Infonum02", "")) %>" /></td></tr>
<tr><td>信息数3</td><td><input type="text" name="Infonum03" value="<%= Server.HtmlEncode(AppConst.GetValue("Infonum03", "")) %>" /></td></tr>
<tr><td>产品数1</td><td><input type="text" name="Productsnum01" value="<%= Server.HtmlEncode(AppConst.GetValue("Productsnum01", "")) %>" /></td></tr>
<tr><td>产品数2</td><td><input type="text" name="Productsnum02" value="<%= Server.HtmlEncode(AppConst.GetValue("Productsnum02", "")) %>" /></td></tr>
<tr><td>产品数3</td><td><input type="text" name="Productsnum03" value="<%= Server.HtmlEncode(AppConst.GetValue("Productsnum03", "")) %>" /></td></tr>
<tr><td>分类广告数1</td><td><input type="text" name="Classadnum01" value="<%= Server.HtmlEncode(AppConst.GetValue("Classadnum01", "")) %>" /></td></tr>
<tr><td>分类广告数2</td><td><input type="text" name="Classadnum02" value="<%= Server.HtmlEncode(AppConst.GetValue("Classadnum02", "")) %>" /></td></tr>
<tr><td>分类广告数3</td><td><input type="text" name="Classadnum03" value="<%= Server.HtmlEncode(AppConst.GetValue("Classadnum03", "")) %>" /></td></tr>
<tr><td>定时生成静态页(小时)</td><td><input type="text" name="MakeHtmlTime" value="<%= Server.HtmlEncode(AppConst.GetValue("MakeHtmlTime", "")) %>" /></td></tr>
<tr><td>网站底部</td><td><textarea name="C_citybottom" rows="5" cols="60"><%= Server.HtmlEncode(AppConst.GetValue("SiteBottom", "")) %></textarea></td></tr>
<tr><td>开通二级域名</td><td><input type="checkbox" name="SiteDnsTwo" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("SiteDnsTwo", False)), "checked", "") %> /></td></tr>
<tr><td>注册需要邮件确认</td><td><input type="checkbox" name="TrueMail" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("TrueMail", False)), "checked", "") %> /></td></tr>
<tr><td>显示过期信息</td><td><input type="checkbox" name="InfoDQTime" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("InfoDQTime", False)), "checked", "") %> /></td></tr>
<tr><td>启用背景色</td><td><input type="checkbox" name="TruebgColor" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("TruebgColor", False)), "checked", "") %> /></td></tr>
<tr><td>生成静态页面</td><td><input type="checkbox" name="JtHtml" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("JtHtml", False)), "checked", "") %> /></td></tr>
<tr><td>安全键盘</td><td><input type="checkbox" name="Safekeybord" value="True" <%= If(AppFun.IsTrue(AppConst.GetValue("Safekeybord", False)), "checked", "") %> /></td></tr>
<tr><td></td><td><input type="submit" value="保存设置" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
