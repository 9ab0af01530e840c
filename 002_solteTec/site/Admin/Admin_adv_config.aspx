<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_config" %>
<html>
<head><title>推广积分设置</title></head>
<body>
<form method="post" action="Admin_adv_config.aspx?action=edit">
<table border="1">
<tr><th colspan="2">行业分类（每个分类的积分）</th></tr>
<tr><td>一级分类</td><td><input type="text" name="bigclass" value="<%= bJifeng %>" /></td></tr>
<tr><td>二级分类</td><td><input type="text" name="smallclass" value="<%= sJifeng %>" /></td></tr>
<tr><th colspan="2">推广（积分/月）</th></tr>
<tr><td>商机推荐</td><td><input type="text" name="info_tj" value="<%= iRs("info_tj").Value %>" /></td></tr>
<tr><td>商机热门</td><td><input type="text" name="info_hot" value="<%= iRs("info_hot").Value %>" /></td></tr>
<tr><td>产品推荐</td><td><input type="text" name="products_tj" value="<%= iRs("products_tj").Value %>" /></td></tr>
<tr><td>产品热门</td><td><input type="text" name="products_hot" value="<%= iRs("products_hot").Value %>" /></td></tr>
<tr><td>企业推荐</td><td><input type="text" name="company_tj" value="<%= iRs("company_tj").Value %>" /></td></tr>
<tr><td>企业热门</td><td><input type="text" name="company_hot" value="<%= iRs("company_hot").Value %>" /></td></tr>
<tr><td>企业库推荐</td><td><input type="text" name="company_company" value="<%= iRs("company_company").Value %>" /></td></tr>
<tr><td>企业商机推荐</td><td><input type="text" name="company_info" value="<%= iRs("company_info").Value %>" /></td></tr>
<tr><td>企业产品推荐</td><td><input type="text" name="company_products" value="<%= iRs("company_products").Value %>" /></td></tr>
<tr><td>企业招聘推荐</td><td><input type="text" name="company_job" value="<%= iRs("company_job").Value %>" /></td></tr>
<tr><td>新闻置顶</td><td><input type="text" name="News_zg" value="<%= iRs("News_zg").Value %>" /></td></tr>
<tr><td>新闻左侧</td><td><input type="text" name="News_left" value="<%= iRs("News_left").Value %>" /></td></tr>
<tr><td>新闻右侧</td><td><input type="text" name="News_right" value="<%= iRs("News_right").Value %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
