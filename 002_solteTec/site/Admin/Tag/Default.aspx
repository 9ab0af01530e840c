<%@ Page Language="VB" Inherits="solteTec.Admin_Tag_default" %>
<html>
<head><title>标签管理</title></head>
<body>
<ul>
<li><a href="../Admin_PageTags_Add.aspx">页面标签生成</a></li>
<li><a href="../Admin_templet_tag.aspx">模板标签说明</a></li>
<li><a href="../Admin_SQLTag.aspx">SQL标签管理</a> | <a href="../Admin_SQLTag_Add.aspx">添加SQL标签</a></li>
</ul>
</body>
</html>
