<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_MakeHtml" %>
<html>
<head><title>生成静态页面</title></head>
<body>
<h3>生成进度</h3>
<div id="makeInfo"><%= MakeHtml.GetMakeInfo() %></div>
<p><input type="button" id="btnCancel" value="取消全部任务" onclick="location='Admin_MakeHtml.aspx?cancel=1';" <%= If(MakeHtml.IsBusy, "", "disabled") %> />
 <a href="Admin_MakeHtml.aspx?suspend=1">暂停</a> | <a href="Admin_MakeHtml.aspx?resume=1">继续</a> | <a href="Admin_MakeHtml.aspx?action=0">刷新</a></p>
<h3>生成任务</h3>
<ul>
<li><a href="Admin_MakeHtml.aspx?action=99">生成所有频道首页</a></li>
<li>生成频道栏目页：<a href="Admin_MakeHtml.aspx?action=11&channel=Info">商业机会</a> | <a href="Admin_MakeHtml.aspx?action=11&channel=Products">产品展厅</a> | <a href="Admin_MakeHtml.aspx?action=11&channel=Shopping">订购中心</a> | <a href="Admin_MakeHtml.aspx?action=11&channel=Company">企业大全</a></li>
<li>生成频道全部信息页：<a href="Admin_MakeHtml.aspx?action=3&channel=info">商业机会</a> | <a href="Admin_MakeHtml.aspx?action=3&channel=products">产品展厅</a> | <a href="Admin_MakeHtml.aspx?action=3&channel=shopping">订购中心</a> | <a href="Admin_MakeHtml.aspx?action=3&channel=company">企业大全</a> | <a href="Admin_MakeHtml.aspx?action=35">分类广告</a>（只生成未生成的：<a href="Admin_MakeHtml.aspx?action=5&channel=info">商机</a> | <a href="Admin_MakeHtml.aspx?action=5&channel=products">产品</a>）</li>
<li>信息列表：<a href="Info_MakeHtml.aspx">商业机会</a> | <a href="products_makehtml.aspx">产品</a> | <a href="shopping_MakeHtml.aspx">订购</a> | <a href="Company_MakeHtml.aspx">企业</a> | <a href="Classad_MakeHtml.aspx">分类广告</a></li>
</ul>
<form method="get" action="Admin_MakeHtml.aspx">
生成指定页面：地址 <input type="text" name="url" value="index.aspx" /> 保存为 <input type="text" name="to" value="index.html" /> <input type="submit" value="生成" />
</form>
<script type="text/javascript">
setInterval(function () {
  var x = new XMLHttpRequest();
  x.open("GET", "Admin_ShowMakeInfo.aspx?t=" + new Date().getTime(), true);
  x.onreadystatechange = function () {
    if (x.readyState != 4 || x.status != 200) return;
    document.getElementById("makeInfo").innerHTML = x.responseText;
    document.getElementById("btnCancel").disabled = x.responseText.indexOf("btnCancel.disabled=true") >= 0;
  };
  x.send();
}, 2000);
</script>
</body>
</html>
