Imports System
Imports System.Collections.specialized
Imports System.Web.UI.WebControls
Imports System.Web.Security
Public Class Sitemb_New_ProductsPwd
	Inherits SafePage
	Protected rsp As ADODB.Recordset
	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' The password check runs only on a post carrying Strsend=isok; otherwise Page_Load does
		' nothing.
		If Request.Form("Strsend") = "isok" Then
			Call pwd_pass()
		End If
	End Sub
	Sub pwd_pass()
		Dim userid, safe_pwd, IsHas
		userid = Request("userid")
		safe_pwd = Request.Form("safe_pwd")
		IsHas = DBMS.ExecScalar("select count(1) from Asean_Member where M_Userid='" & Replace(userid, "'", "''") & "' and M_safepwd=" & _
		"'" & Replace(safe_pwd, "'", "''") & "'")

		' A zero count means no member matches both userid and password, so an alert is shown and
		' the page reloads for the same userid.
		If IsHas = 0 Then
			Response.Write("<script>alert(""" & "密码错误！" & """);location.href='New_ProductsPwd.aspx?userid=" & UrlPart(userid) & "';</script>")
		Else
			' The ticket names the userid and expires after one year; its encrypted form in
			' Strsafe_pwd is what New_Products decrypts and compares.
			Dim ticket As New FormsAuthenticationTicket(1, CStr(userid) & "", DateTime.Now, DateTime.Now.AddYears(1), False, "")
			Response.Cookies("Strsafe_pwd").Value = FormsAuthentication.Encrypt(ticket)
			If AppConst.JtHtml Then
				Response.Redirect("New_Products_" & UrlPart(userid) & ".html")
			Else
				Response.Redirect("New_Products.aspx?userid=" & UrlPart(userid) & "")
			End If
		End If
	End Sub
	Private Function UrlPart(ByVal s) As String
		Return Replace(Server.UrlEncode(CStr(s) & ""), "'", "%27")
	End Function
	Protected Sub Page_Loaded()
		' rsp is never assigned in this class, so the Nothing check keeps Close from failing.
		If rsp IsNot Nothing Then rsp.Close()
		rsp = Nothing
		DBMS.Close()
	End Sub
End Class
