<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_PageTags_Add" %>
<html>
<head><title><%= channelName %>标签生成</title>
<script type="text/javascript">
function tagArgs() {
  var args = [], els = document.getElementsByTagName("*");
  for (var i = 0; i < els.length; i++) {
    var e = els[i];
    if (!/^[siu]_P_/.test(e.id || "")) continue;
    args.push(e.type == "checkbox" ? (e.checked ? "True" : "False") : e.value);
  }
  return args.join(",");
}
function setTagScript() {
  var sel = document.getElementById("txtTagName");
  if (!sel || !sel.value) return;
  var expr = sel.value + "(" + tagArgs() + ")";
  document.getElementById("txtTag").value = "[SF," + expr + "]";
  document.getElementById("txtJs").value = '<script type="text/javascript" src="<%= AppConst.SiteUrl %>/tagjs.aspx?t=' + encodeURIComponent(expr) + '"></' + 'script>';
  document.getElementById("lnkPreview").href = "../tagjs.aspx?p=1&t=" + encodeURIComponent(expr);
}
function checkInput(el) {
  if (/^i_/.test(el.id) && (event.keyCode < 48 || event.keyCode > 57) && event.keyCode != 45) event.returnValue = false;
}
function openwin(url, el, style) {
  window.open(url + (url.indexOf("?") < 0 ? "?" : "&") + "id=" + el.id + "&val=" + encodeURIComponent(el.value), "_blank", style || "width=400,height=500");
}
</script>
</head>
<body onload="setTagScript();">
<form id="form1" runat="server">
<table>
<tr><td>标签</td><td><asp:DropDownList ID="txtTagName" runat="server" AutoPostBack="true" /></td></tr>
<tr><td>说明</td><td id="div_methodDescribe" runat="server"></td></tr>
<tr><td>参数</td><td id="div_parameters" runat="server"></td></tr>
<tr><td>模板标签</td><td><input type="text" id="txtTag" size="100" readonly="readonly" /> <input type="button" value="生成" onclick="setTagScript();" /></td></tr>
<tr><td>JS调用</td><td><input type="text" id="txtJs" size="100" readonly="readonly" /> <a id="lnkPreview" href="#" target="_blank">预览</a></td></tr>
</table>
</form>
</body>
</html>
