Imports ADODB

Public Class user_user_adv_sendkeyword
	Inherits solteTec.MemberLoginPage

	Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' Only the "add" action does any work; any other query string leaves the page to render
		' without touching the database.
		If Request.QueryString("action")="add" Then '添加新广告
			'读取积分
			Dim rs,rs1,mrs
			Dim myjifeng
			' CLng makes the requested points a whole number, and text that cannot be converted
			' raises an error before any query runs.
			myjifeng=CLng(Request("jifeng"))
			rs1 = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
			' A negative amount is refused so that the later subtraction cannot raise the balance,
			' and the stored balance must be at least the amount asked for.
			If myjifeng < 0 Or rs1("D_num") < myjifeng Then '判断是否积分已不够
				Response.Write("<script language=javascript>alert(""您提交广告时的积分不够！"");history.go(-1)</script>")
				 Response.End		   
			End If
			mrs = DBMS.Execute("select * from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			If mrs.eof  Then '判断会员名是否存在
				Response.Write("<script language=javascript>alert(""输入的会员名不存在！"");history.go(-1)</script>")
				Response.End	
			End If
			' Keyword, menuid and typeid together identify one slot; menuid and typeid go through
			' Val then CLng, so "12abc" becomes 12.
			rs = DBMS.Execute("select * from Asean_keywordad where keyword='" & Replace(Request("SmallClassId"), "'", "''") & "' and menuid=" & CLng(Val(Request("menuid"))) & " and typeid=" & CLng(Val(Request("typeid"))), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
			If not rs.EOF Then '判断此关键词是否已经购买
				Response.Write("<script language=javascript>alert(""对不起，此关键词已经被注册！"");history.go(-1)</script>")
				 Response.End	
			End If
			rs.addnew
			rs("userid") = AppConst.CookieUserID
			rs("keyword") = Request("SmallClassId")
			rs("jifeng") = myjifeng
			rs("datatimeT") = Today
			' The expiry date is counted from today; for example, datatimed=30 gives a date thirty
			' days after today.
			rs("datatimeD") = Date.Today.AddDays(AppFun.IsNull(Request("datatimed"),0))
			rs("typeid") = Request("typeid")
			rs("menuid") = Request("menuid")
			rs("pic") = Request("pic")
			rs("weburl") = Request("weburl")
			rs("remark") = Request("remark")
			rs("unit") = 0
			rs.update
			rs.close
			rs = Nothing
			' The deduction uses the locked recordset opened at the start and happens only after
			' the ad row is saved.
			rs1("D_num") = rs1("D_num") - myjifeng
			rs1.update
			rs1.close
			rs1 = Nothing
			AppFun.ShowAlertMessage("广告投放成功,我们的工作人员会在一个工作日之内为您审核。", "user_adv_list.aspx", True)	
		End If
	End Sub

	''' <summary>
	''' Closes the DBMS connection that Page_Load used.
	''' </summary>
	Protected Sub Page_Loaded() 
		DBMS.Close()
	End Sub
End Class
