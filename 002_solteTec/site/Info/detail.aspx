<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_detail" %>
<html>
<head><title><%= Server.HtmlEncode("" & InfoTitle) %> - 商业机会</title></head>
<body>
<%= CompanyLogo() %>
<h3><%= Server.HtmlEncode("" & InfoTitle) %></h3>
<p>类型：<%= InfoType %>　发布时间：<%= rslist("I_fbtime").Value %>　有效期至：<%= rslist("I_JzTime").Value %>　点击：<%= rslist("I_hits").Value %></p>
<p>公司：<%= AppFun.GetCompanyHyperlink(CInt(rsm("M_Habitus").Value), CInt(rsc("id").Value), "" & I_userid, "" & rsc("C_name").Value) %></p>
<a name="big"></a>
<%= InfoPicture() %>
<%= SmallPicture() %>
<%= InfoDetail() %>
<h4>联系方式</h4>
<script type="text/javascript" src="../Include/DetailInfo.aspx?type=2&amp;id=<%= rslist("id").Value %>"></script>
<p><a href="send.aspx?id=<%= rslist("id").Value %>&amp;strId=<%= Server.UrlEncode("" & I_userid) %>">发送询价</a>
 | <a href="../user/user_favorite_info.aspx?F_id=<%= rslist("id").Value %>&amp;F_type=1&amp;send=add">加入收藏</a></p>
<h4>该公司的其他商机</h4>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
