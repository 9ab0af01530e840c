<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_sort" %>
<html>
<head><title><%= ThreeClassName %> - 商业机会</title>
<script type="text/javascript">
function selectcolor(row, box, id) {
  var f = document.list.itext, ids = f.value ? f.value.split(',') : [], i = ids.indexOf(String(id));
  if (box.checked) { if (i < 0) ids.push(String(id)); row.style.backgroundColor = '#FFFFCC'; }
  else { if (i >= 0) ids.splice(i, 1); row.style.backgroundColor = ''; }
  f.value = ids.join(',');
}
</script>
</head>
<body>
<h3><%= ThreeClassName %></h3>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
