<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Backup_data" %>
<html>
<head><title>数据库备份与恢复</title></head>
<body>
<form name="backup" method="post" action="Admin_Backup_data.aspx?act=backup">
<table>
<tr><th colspan="2">备份数据库</th></tr>
<tr><td>数据库名称</td><td><input type="text" name="databasename" value="b2b" /></td></tr>
<tr><td>备份文件</td><td><input type="text" name="bak_file" value="App_Data/$dataname.bak" /> （$dataname 代表数据库名称）</td></tr>
<tr><td></td><td><input type="submit" value="备份" /></td></tr>
</table>
</form>
<form name="restore" method="post" action="Admin_Backup_data.aspx?act=restore">
<table>
<tr><th colspan="2">恢复数据库</th></tr>
<tr><td>数据库名称</td><td><input type="text" name="databasename" value="b2b" /></td></tr>
<tr><td>备份文件</td><td><input type="text" name="bak_file" value="App_Data/$dataname.bak" /></td></tr>
<tr><td></td><td><input type="submit" value="恢复" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
