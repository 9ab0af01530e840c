''' <summary>
''' Shows and edits the member's featured staff entry in asean_star. On send=mod, ModF inserts or
''' updates the entry first. Page_Load then loads the company row into Rs and the star row into
''' rsstar. WriteStarImage and WriteVerifyState render from rsstar, so they depend on Page_Load
''' having run. Page_Loaded closes both recordsets and the connection.
''' </summary>
Public Class user_user_company_star
	Inherits MemberLoginPage

	Protected Rs, rsstar
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim [send] = Request.Form("send")
		If [send] = "mod" Then ModF()
		' Apostrophes in the user ID are doubled so they stay inside the SQL string literal.
		Rs = DBMS.Execute("Select * from Asean_Company where C_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
		If Rs.eof Then
			AppFun.ShowErrorMessage("读取公司信息时出错！|请与管理员联系。|")
			Err.Clear()
		End If
		rsstar = DBMS.Execute("SELECT * FROM asean_star WHERE star_userid = '" & Replace(AppConst.CookieUserID, "'", "''") & "'")
	End Sub

	Protected Sub WriteStarImage()
		If rsstar.eof Then
			' With no star row, a 30×30 placeholder is shown. A row without a picture gets a
			' 100×100 placeholder instead.
			Response.Write("<img src=""images/noworkshop.gif""  name=""pic"" width=""30"" border=0 height=""30"" id=""pic"">")
		Else
			If AppFun.IsNull(rsstar("star_pic")) Then
				Response.Write("<img src=""images/noworkshop.gif""  name=""pic"" width=""100"" border=0 height=""100"" id=""pic"">")
			Else
				' The file name is HTML-encoded because it goes into both the href and src
				' attributes.
				Dim picName As String = Server.HtmlEncode(CStr(rsstar("star_pic").Value))
				Response.Write("<a href=""" & AppConst.SiteUrl & "/company/star/" & picName & """ target=_blank><img src=""/company/star/" & picName & """ alt=""浏览大图""  name=""pic"" width=""100"" height=""100"" id=""pic"" border=""0""></a>")
			End If
		End If
	End Sub
	Protected Sub WriteVerifyState()
		' OrElse keeps star_pass from being read when there is no row. A star_pass value other
		' than 0 or 1 writes nothing.
		If rsstar.eof OrElse rsstar("star_pass").Value = 0 Then
			Response.Write("<font color=red ><b>未审核</b></font>")
		ElseIf rsstar("star_pass").Value = 1 Then
			Response.Write("<font color=green ><b>已审核</b></font>")
		End If
	End Sub

	Sub ModF()
		Dim rsEdit
		rsEdit = DBMS.Execute("SELECT * FROM asean_star WHERE star_userid = '" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
		' This works as an upsert: a new row is added only when the member has none.
		If rsEdit.eof Then rsEdit.addnew()
		rsEdit("star_name").Value = Trim(Request.Form("name"))
		' Blank post, picture or content fields keep their stored values. The name is always
		' overwritten, even with an empty string.
		If Not Trim(Request.Form("post")) = "" Then rsEdit("star_post").Value = Trim(Request.Form("post"))
		If Not Trim(Request.Form("picture")) = "" Then rsEdit("star_pic").Value = Trim(Request.Form("picture"))
		If Not Trim(Request.Form("content")) = "" Then rsEdit("star_intro").Value = Trim(Request.Form("content"))
		' Every save resets star_pass to 0, so the entry shows as unreviewed again until it is
		' approved.
		rsEdit("star_pass").Value = 0
		rsEdit("star_date").Value = Now()
		rsEdit("star_userid").Value = AppConst.CookieUserID
		rsEdit.update()
		rsEdit.close()
		rsEdit = Nothing
		AppFun.ShowAlertMessage("信息修改成功,点击返回用户中心！", "User_system_main.aspx", True)
	End Sub

	Protected Sub Page_Loaded()
		Rs.Close()
		Rs = Nothing
		rsstar.Close()
		rsstar = Nothing
		DBMS.Close()
	End Sub

End Class
