''' <summary>
''' Changes a member's password when the form posts send=mod. ModI hashes the old and new passwords
''' with the cookie user ID and counts matching member rows to check the old one. It then stores the
''' new hash and writes it into the login cookie before showing a success alert.
''' </summary>
Public Class user_User_company_pass
	Inherits MemberLoginPage

	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim [send] = Request.Form("send")
		If [send] = "mod" Then ModI()
	End Sub

	Sub ModI()
		' Spaces are trimmed and apostrophes removed before hashing, so "pa'ss" and "pass" give
		' the same hash. The new password is cleaned the same way.
		Dim oldpass = AppFun.MD5Encrypt(Replace(Trim(Request("OldM_Password")), "'", ""), AppConst.CookieUserID)
		Dim newpass = AppFun.MD5Encrypt(Replace(Trim(Request("M_Password")), "'", ""), AppConst.CookieUserID)
		Dim oldp = DBMS.ExecScalar("Select count(1) From Asean_Member Where M_userid='" & AppConst.CookieUserID & "' and M_Password='" & oldpass & "'")
		If oldp = 0 Then AppFun.ShowErrorMessage("旧密码不正确不能进行密码更改操作。|")
		DBMS.ExecNonQuery("Update Asean_Member Set M_Password='" & newpass & "' Where M_userid='" & AppConst.CookieUserID & "'")
		' The incoming cookie is copied to the response first, so its other keys are kept when
		' Dallerio_pass is replaced with the new hash.
		Response.Cookies.Set(Request.Cookies("MemberLogin"))
		Response.Cookies("MemberLogin")("Dallerio_pass") = newpass
		AppFun.ShowAlertMessage("密码修改成功！", "User_system_main.aspx", True)
	End Sub

End Class
