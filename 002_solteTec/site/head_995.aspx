<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Head_995" %>
<table><tr>
<td background="images/<%= indexpic %>"><a href="<%= AppConst.SiteUrl %>/index.aspx">首页</a></td>
<td background="images/<%= infopic %>"><a href="<%= AppConst.SiteUrl %>/Info/index.aspx"><font color="<%= infofont %>">商业机会</font></a></td>
<td background="images/<%= Productspic %>"><a href="<%= AppConst.SiteUrl %>/Products/index.aspx"><font color="<%= Productsfont %>">产品展厅</font></a></td>
<td background="images/<%= Companypic %>"><a href="<%= AppConst.SiteUrl %>/Company/index.aspx"><font color="<%= Companyfont %>">企业大全</font></a></td>
<td background="images/<%= Shoppingpic %>"><a href="<%= AppConst.SiteUrl %>/Shopping/index.aspx"><font color="<%= Shoppingfont %>">订购中心</font></a></td>
</tr></table>
<% Page_Loaded() %>
