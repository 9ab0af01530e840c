''' <summary>
''' Lets a member move one of their own companies into a promotion unit. Page_Load always loads the
''' point-price settings into sRs. For action=add it checks how many companies already fill the
''' chosen C_unit. It then confirms the company belongs to the cookie user and compares the user's
''' point balance with that unit's price. Finally it writes the unit and dates back to the company
''' row. Every failed check alerts, steps the browser back and ends the response.
''' </summary>
Public Class user_user_adv_sendcompany
Inherits MemberLoginPage

Protected sRs As ADODB.Recordset

Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

	sRs = DBMS.Execute("select * from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

	Select Case Request("action")
		Case "add"
			Dim c_unit = AppFun.IsNull(Request("c_unit"), 0)
			Dim toid = AppFun.IsNull(Request("companyid"), 0)
			Dim n = DBMS.ExecScalar("select count(*) from Asean_Company where C_unit=" & Val(c_unit) & "")
			' More than 20 companies in the unit stops the request. With 21 existing it alerts and
			' ends; with exactly 20 it proceeds.
			If n > 20 Then
				Response.Write("<script language=""javascript"">alert('对不起，您选择推荐企业的广告位已全部出售！');history.go(-1)</script>")
				Response.End()
			End If
			' The parameterised lookup matches both id and owner, so an empty result covers a
			' missing company and another member's company alike.
			Dim cothrs = DBMS.ExecCommand("select * from Asean_Company where id=? and C_userid=?", CLng(Val(toid)), AppConst.CookieUserID)
			If cothrs.eof Then
				Response.Write("<script language=""javascript"">alert('对不起，该企业找不到或可能被删除！');history.go(-1)</script>")
				Response.End()
			End If
			Dim uJrs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
			' Units 1, 2, 4, 5, 6 and 7 are priced by company_tj, company_job, company_info,
			' company_products, company_company and company_hot. Any other value is rejected,
			' including the default 0 when c_unit is absent.
			Select Case c_unit
				Case 1
					If uJrs("D_num").Value < sRs.Fields("company_tj").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case 2
					If uJrs("D_num").Value < sRs.Fields("company_job").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case 4
					If uJrs("D_num").Value < sRs.Fields("company_info").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case 5
					If uJrs("D_num").Value < sRs.Fields("company_products").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case 6
					If uJrs("D_num").Value < sRs.Fields("company_company").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case 7
					If uJrs("D_num").Value < sRs.Fields("company_hot").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
				Case Else
					Response.Write("<script language=""javascript"">alert('对不起，请选择广告类型！');history.go(-1)</script>")
					Response.End()
			End Select
			uJrs.Close()
			uJrs = Nothing
			cothrs("C_unit").value = c_unit
			' C_tjunit is reset to 0 and C_tjtime is stamped with the server time. C_dqtime is
			' stored as submitted.
			cothrs("C_tjunit").Value = 0
			cothrs("C_tjtime").Value = Now
			cothrs("C_dqtime").Value = Request("C_dqtime")
			cothrs.update()
			cothrs.Close()
			cothrs = Nothing
			Response.Write("<script language=""javascript"">alert('提交成功，我们的工作人员会在一个工作日为您审核！');location.href='user_adv_sendcompany.aspx'</script>")
	End Select
End Sub
''' <summary>
''' Releases the settings recordset opened on every load.
''' </summary>
Protected Sub Page_Loaded()
	sRs.Close()
	sRs = Nothing
	DBMS.Close()
End Sub

End Class
