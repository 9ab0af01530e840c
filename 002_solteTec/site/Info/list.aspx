<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_list" %>
<html>
<head><title><%= BigClassName %> - 商业机会</title>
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
<h3><%= BigClassName %></h3>
<%= InfoTypeLink() %>
<%= SearchForm() %>
<%= GetSmallList(4) %>
<%= ViewLink() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 条</p>
<h4>热门商机</h4>
<%= GetHotInfo(10) %>
<h4>推荐企业</h4>
<%= GetTopCompany(10) %>
</body>
</html>
<% Page_Loaded() %>
