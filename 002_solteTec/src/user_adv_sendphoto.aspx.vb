Imports ADODB

Public Class user_user_adv_sendphoto
	Inherits solteTec.MemberLoginPage

	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' "add" is the only action handled; any other value falls through with no database writes.
		Select Case Request.QueryString("action")
		Case "add"
			Dim rs, myvalue, myjifeng
			'判断会员名是否存在
			If DBMS.ExecScalar("select count(*) from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'") <= 0 Then
				Response.Write("<script language=javascript>alert(""输入的会员名不存在！"");history.go(-1)</script>")
				Response.End
			End If
			' The cost is read from the ad class row chosen by sortid, not from the request, and
			' Val turns non-numeric text into 0.
			Dim ad As Recordset = DBMS.ExecCommand("select S_jifeng, S_rebate from Asean_adclass where id=?", CLng(Val(Request("sortid"))))
			If ad.EOF Then AppFun.ShowErrorMessage("数据类型不正确！|")
			' The cost is the list price times the rebate; for example, S_jifeng 100 and S_rebate
			' 0.8 give 80, a missing rebate counts as 1, and a missing price gives a cost of 0.
			myjifeng = AppFun.IsNull(ad("S_jifeng").Value, 0) * AppFun.IsNull(ad("S_rebate").Value, 1) '实际投放广告要消耗的积分
			ad.Close()
			myvalue = DBMS.ExecScalar("select D_num from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'") '用户现有积分
			If myjifeng < 0 Or myvalue < myjifeng then '判断是否积分已不够
				Response.Write("<script language=javascript>alert(""您提交广告时的积分不够！"");history.go(-1)</script>")
				 Response.End		   
			End If
			' 记录广告申请
			rs = DBMS.Execute("select * from Asean_adlist where A_sortid=" & CLng(Val(Request("sortid"))) & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
			rs.addnew
			rs("A_userid") = AppConst.CookieUserID
			rs("A_typeid") = Request("typeid")
			rs("A_sortid") = Request("sortid")
			rs("A_jifen") = myjifeng
			rs("A_starttime") = Request("A_starttime")
			rs("A_endtime") = Request("A_endtime")
			rs("A_rebate") = Request("A_rebate")
			rs("A_pic") = Request("A_pic")
			rs("A_website") = Request("A_website")
			rs("A_explain") = Request("A_explain")
			rs("A_webname") = Request("A_webname")
			rs("A_unit") = 0
			rs.update
			' The computed cost is subtracted in SQL after the ad row has been saved, so the
			' balance changes only for a stored request.
			DBMS.ExecNonQuery("update Asean_jifeng set D_num=D_num-" & myjifeng & " where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			rs.close
			rs = Nothing
			' After success the user returns to this same submission page.
			AppFun.ShowAlertMessage("广告投放成功,我们的工作人员会在一个工作日之内为您审核。", "user_adv_sendphoto.aspx", True)
		End Select
	End Sub

	Protected Sub Page_Loaded() 
		DBMS.Close()
	End Sub
End Class
