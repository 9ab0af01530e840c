''' <summary>
''' Maps the M_user query-string code to a registration result heading and a follow-up line, kept
''' with M_email in protected fields for the page markup.
''' </summary>
Public Class user_regb
Inherits SafePage

Protected M_email, M_user, M_information
Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
	M_email = Request.QueryString("M_email")
	M_user = Request.QueryString("M_user")
	' Codes 3, 6 and 11 get their own messages; any other or missing code gets an error pair.
	Select Case M_user
		Case "3"
			M_user = "恭喜,您已经成功注册" & AppConst.SiteName & "免费会员!"
			M_information = "请点击信中的<font color=""#FF5C00"">““确认””</font>按钮进行验证."
		Case "6"
			M_user = "恭喜,您注册的" & AppConst.SiteNameFW & "会员信息已提交成功，我们的客服会在一个工作日之内与您取得联系!"
			M_information = "请查收您的邮件."
		Case "11"
			M_user = "恭喜,您注册的金牌供应商信息已提交成功，我们的客服会在一个工作日之内与您取得联系!"
			M_information = "请查收您的邮件."
		Case Else
			M_user = "对不起，没有此会员类型"
			M_information = "程序出错，请与管理员联系，谢谢!."
	End Select
End Sub
Protected Sub Page_Loaded()
	DBMS.Close()
End Sub


End Class
