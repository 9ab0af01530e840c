<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_rega" %>
<html>
<head><title>企业会员注册</title></head>
<body>
<form name="reg" method="post" action="rega.aspx?action=send">
<input type="hidden" name="send" value="reg" />
<input type="hidden" name="RegCheckCode" value="<%= RegCheckCode %>" />
<table>
<tr><td>会员类型</td><td>
<input type="radio" name="M_Habitus" value="3" checked="checked" />免费会员
<input type="radio" name="M_Habitus" value="6" /><%= AppConst.SiteNameFW %>会员
<input type="radio" name="M_Habitus" value="11" />金牌供应商</td></tr>
<tr><td>会员名</td><td><input type="text" name="J_z_Z_LoginId" /></td></tr>
<tr><td>密码</td><td><input type="password" name="J_z_Z_Md5Password" /></td></tr>
<tr><td>公司名称</td><td><input type="text" name="J_z_Z_Company" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="J_z_Z_Email" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="J_z_Z_FirstName" /></td></tr>
<tr><td>性别</td><td><select name="J_z_Z_Title"><option value="先生">先生</option><option value="女士">女士</option></select></td></tr>
<tr><td>电话</td><td><input type="text" name="J_z_Z_PhoneCountry" size="4" value="86" />-<input type="text" name="J_z_Z_PhoneArea" size="4" />-<input type="text" name="J_z_Z_PhoneNumber" /></td></tr>
<tr><td>传真</td><td><input type="text" name="J_z_Z_FaxCountry" size="4" value="86" />-<input type="text" name="J_z_Z_FaxArea" size="4" />-<input type="text" name="J_z_Z_FaxNumber" /></td></tr>
<tr><td>手机</td><td><input type="text" name="J_z_Z_MobileNo" /></td></tr>
<tr><td>国家</td><td><input type="text" name="CountryListCN" value="中国" /></td></tr>
<tr><td>省份</td><td><input type="text" name="provinceCN" /></td></tr>
<tr><td>城市</td><td><input type="text" name="capitalCN" /></td></tr>
<tr><td>县/区</td><td><input type="text" name="cityCN" /></td></tr>
<tr><td>街道地址</td><td><input type="text" name="J_z_Z_Address" /></td></tr>
<tr><td>职位</td><td><input type="text" name="J_z_Z_JobTitle" /></td></tr>
<tr><td>经营模式</td><td><input type="text" name="J_z_Z_BizType" /></td></tr>
<tr><td>主营行业</td><td><input type="text" name="J_z_Z_CategoryId" /></td></tr>
<tr><td>主营产品</td><td><input type="text" name="J_z_Z_SaleKeywords" /></td></tr>
<tr><td>采购产品</td><td><input type="text" name="J_z_Z_BuyKeywords" /></td></tr>
<tr><td></td><td><input type="submit" value="注册" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
