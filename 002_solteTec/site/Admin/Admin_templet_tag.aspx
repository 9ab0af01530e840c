<%@ Page Language="VB" Inherits="solteTec.Admin_Admin_templet_tag" %>
<html>
<head><title>模板标签说明</title></head>
<body>
<h3>模板标签</h3>
<table border="1">
<tr><th>标签</th><th>说明</th><th>例子</th></tr>
<tr><td>[SP:属性名]</td><td>网站属性（AppConst 中标记为标签的属性）</td><td>[SP:SiteName]</td></tr>
<tr><td>[PP:属性名]</td><td>当前页面的属性</td><td>[PP:ChannelName]</td></tr>
<tr><td>[SF,函数名(参数1,参数2)]</td><td>网站函数（AppFun 中标记为标签的函数），SF 后的字符为参数分隔符</td><td>[SF,CreateInfo(False,,10)]</td></tr>
<tr><td>[PF,函数名(参数)]</td><td>当前页面的函数</td><td>[PF,GetSmallList(4)]</td></tr>
<tr><td>[ST,标签名(参数)]</td><td>SQL标签</td><td>[ST,ArticleContent(1,1,文章)]</td></tr>
<tr><td>[!--#include file="文件"--]</td><td>包含模板文件</td><td>[!--#include file="top.html"--]</td></tr>
<tr><td>[Info_n] [Products_n] [Shopping_n] [Company_n] [Classad_n]</td><td>自定义信息标签</td><td>[Info_1]</td></tr>
</table>
<p><a href="Admin_PageTags_Add.aspx">页面标签生成</a> | <a href="Admin_SQLTag.aspx">SQL标签管理</a></p>
</body>
</html>
