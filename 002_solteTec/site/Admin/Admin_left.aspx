<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_left" %>
<html>
<head><title>管理菜单</title>
<script type="text/javascript">var Element = { toggle: function (id) { var e = document.getElementById(id); e.style.display = e.style.display == "none" ? "" : "none"; } };</script>
</head>
<body>
<table>
<tr><td><a href="Admin_main.aspx" target="main">后台首页</a> | <a href="Admin_check.aspx?send=logout" target="_top">退出登录</a></td></tr>
<% If CheckPurview("System") Then %>
<tr><th>系统设置</th></tr>
<tr><td><a href="Admin_site_config.aspx" target="main">网站信息配置</a></td></tr>
<tr><td><a href="Admin_site_copyright.aspx" target="main">版权/法律/关于我们/服务条款</a></td></tr>
<tr><td><a href="Admin_Classlist.aspx" target="main">行业分类管理</a></td></tr>
<tr><td><a href="Admin_Backup_data.aspx" target="main">数据库备份/恢复</a></td></tr>
<tr><td><a href="Admin_manager_password.aspx" target="main">修改密码</a></td></tr>
<% End If %>
<% If CheckPurview("Mamage") Then %>
<tr><td><a href="Admin_manager_add.aspx" target="main">管理员管理</a></td></tr>
<% End If %>
<% If CheckPurview("Channel") Then %>
<tr><th>频道</th></tr>
<tr><td><a href="channel_manage.aspx" target="main">频道管理</a> | <a href="Channel_add.aspx" target="main">添加频道</a></td></tr>
<% End If %>
<% If CheckPurview("Ghtml") Then %>
<tr><th>静态页面与标签</th></tr>
<tr><td><a href="Admin_MakeHtml.aspx" target="main">生成静态页面</a></td></tr>
<tr><td><a href="Admin_templet_tag.aspx" target="main">模板标签</a> | <a href="Admin_SQLTag.aspx" target="main">SQL标签</a></td></tr>
<tr><td><a href="Member_templetlist.aspx" target="main">会员网站模板</a></td></tr>
<% End If %>
<% If CheckPurview("Member") Then %>
<tr><th>会员</th></tr>
<tr><td><a href="Member_manage.aspx" target="main">会员管理</a> | <a href="Member_add.aspx" target="main">添加会员</a></td></tr>
<tr><td><a href="Member_manage_sq.aspx" target="main">会员申请</a> | <a href="Member_jifeng.aspx" target="main">积分</a></td></tr>
<tr><td><a href="Member_send_email.aspx" target="main">发送邮件</a></td></tr>
<% End If %>
<% If CheckPurview("Company") Then %>
<tr><td><a href="Company_list.aspx" target="main">企业管理</a></td></tr>
<% End If %>
<% If CheckPurview("Info") Then %>
<tr><td><a href="Info_manage.aspx" target="main">供求信息管理</a> | <a href="info_makejs.aspx" target="main">JS调用</a></td></tr>
<% End If %>
<% If CheckPurview("Products") Then %>
<tr><td><a href="products_manage_passed.aspx" target="main">产品管理</a> | <a href="products_manage_nopass.aspx" target="main">审核</a></td></tr>
<% End If %>
<% If CheckPurview("Shopping") Then %>
<tr><td><a href="Shopping_manage_passed.aspx" target="main">商城管理</a> | <a href="Shopping_manage_order.aspx" target="main">订单</a></td></tr>
<% End If %>
<% If CheckPurview("Classad") Then %>
<tr><td><a href="Classad_list.aspx" target="main">分类广告管理</a> | <a href="Classad_type.aspx" target="main">类别</a></td></tr>
<% End If %>
<% If CheckPurview("Adv") Then %>
<tr><th>广告</th></tr>
<tr><td><a href="Admin_Adv_site.aspx" target="main">广告位管理</a> | <a href="Admin_adv_keyword.aspx" target="main">关键字广告</a></td></tr>
<% Do While Not dr.EOF %>
<tr><td><a href="Admin_Adv_list.aspx?typeid=<%= dr("id").Value %>" target="main"><%= dr("T_ad_typename").Value %></a></td></tr>
<% dr.MoveNext : Loop %>
<% End If %>
<% If CheckPurview("Jifeng") Then %>
<tr><td><a href="Admin_adv_config.aspx" target="main">推广积分设置</a></td></tr>
<% End If %>
<% If CheckPurview("Infotj") Then %>
<tr><td><a href="Ad_hdp_edit.aspx" target="main">首页幻灯片</a> | <a href="Ad_info_tuijian.aspx" target="main">推荐信息</a></td></tr>
<% End If %>
<% If CheckPurview("Vote") Then %>
<tr><td><a href="Admin_votelist.aspx" target="main">投票管理</a></td></tr>
<% End If %>
<% If CheckPurview("Guestbook") Then %>
<tr><td><a href="Admin_questionlist.aspx" target="main">留言管理</a></td></tr>
<% End If %>
<% If CheckPurview("Xunjia") Then %>
<tr><td><a href="Admin_xunjialist.aspx" target="main">询价管理</a></td></tr>
<% End If %>
<% If CheckPurview("Chatmsg") Then %>
<tr><td><a href="Admin_chatmsglist.aspx" target="main">聊天记录</a></td></tr>
<% End If %>
<% If CheckPurview("Friend") Then %>
<tr><td><a href="Links_manger.aspx" target="main">友情链接</a></td></tr>
<% End If %>
<% If CheckPurview("Jobs") Then %>
<tr><td><a href="Job_works_list.aspx" target="main">招聘管理</a> | <a href="Job_person_list.aspx" target="main">求职者</a></td></tr>
<% End If %>
<% If CheckPurview("Case") Then %>
<tr><td><a href="case_manger.aspx" target="main">案例管理</a></td></tr>
<% End If %>
</table>
<% WriteScript() %>
</body>
</html>
<% Page_Loaded() %>
