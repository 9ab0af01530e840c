<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_search" %>
<html>
<head><title><%= Server.HtmlEncode("" & Keyword) %> - 商机搜索</title>
<script type="text/javascript">
function selectcolor(row, box, id) {
  var f = document.list.itext, ids = f.value ? f.value.split(',') : [], i = ids.indexOf(String(id));
  if (box.checked) { if (i < 0) ids.push(String(id)); row.style.backgroundColor = '#FFFFCC'; }
  else { if (i >= 0) ids.splice(i, 1); row.style.backgroundColor = ''; }
  f.value = ids.join(',');
}
function check() { return true; }
</script>
</head>
<body>
<%= InfoTypeLink() %>
<%= SearchForm() %>
<%= ViewLink() %>
<p>找到 <%= RecordCount %> 条</p>
<%= RecordList() %>
<%= Pagination() %>
<h4>推荐企业</h4>
<%= GetTopCompany(10, Keyword) %>
</body>
</html>
<% Page_Loaded() %>
