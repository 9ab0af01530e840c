Option Strict Off
Option Explicit On
Public Class AD_ad_order
	Inherits BasePage
    Protected strid

	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' If the id query value is missing, strid is 0, which the next line rejects.
		strid = AppFun.IsNull(Request.QueryString("id"), 0)
		If strid = 0 Then AppFun.ShowErrorMessage("数据类型不正确！|")
		' Saving only happens on a post whose Strsend field is "isok". A plain GET just shows the
		' form.
		If Request.Form("Strsend") = "isok" Then Call Add_ad()
	End Sub
	
	Sub Add_ad()
		Dim rs As Object
		Dim uid As Object
		uid = Request.Form("userid")
		Dim pwd As Object
		' The password is hashed with the userid as the second argument before it is compared with
		' the stored M_Password.
		pwd = AppFun.MD5Encrypt(Request.Form("pwd"), uid)
		' Login is checked only when a userid was given, so an order without one is still saved.
		If Not (AppFun.IsNull(uid)) Then check_userid(uid, pwd)
		rs = DBMS.Execute("select * from Asean_membersendad ", 2, 3)
		rs.addnew()
		rs("A_ad").Value = Request.Form("ad")
		rs("A_userid").Value = uid
		rs("A_name").Value = Request.Form("name")
		rs("A_sex").Value = Request.Form("sex")
		rs("A_company").Value = Request.Form("company")
		' Phone parts "010", "1234567" and "8" are stored as "010-1234567-8". Empty parts still
		' leave the dashes.
		rs("A_tel").Value = Request.Form("tel1") & "-" & Request.Form("tel2") & "-" & Request.Form("tel3")
		rs("A_mobile").Value = Request.Form("mobile")
		rs("A_email").Value = Request.Form("email")
		rs.update()
		rs.close()
		rs = Nothing
        Call AppFun.ShowAlertMessage("提示：您的购买的广告已提交成功!", "adserver.htm", True)
	End Sub
	Sub check_userid(ByVal user As Object, ByVal pass As Object)
		Dim sqlstr, rs
		sqlstr = "select count(1) from Asean_Member where M_userid='" & Replace(CStr(user), "'", "''") & "' and M_Password='" & Replace(CStr(pass), "'", "''") & "'"
		rs = DBMS.ExecScalar(sqlstr)
		' When no member matches, Response.End stops the request, so Add_ad never reaches its
		' insert.
		If rs <= 0 Then
            Call AppFun.ShowAlertMessage("错误提示：您输入的用户登录名或密码不正确!", "ad_order.aspx?id=" & Request.Form("lngid") & "", True)
            Response.End()
		End If
	End Sub
	Protected Sub Page_Loaded()
		DBMS.Close()
	End Sub
End Class
