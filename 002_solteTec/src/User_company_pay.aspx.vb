Imports ADODB

''' <summary>
''' Manages a member's list of payment (bank) records. Page_Load first runs the action named in
''' Action (add, set default, or delete) and then loads the member's rows, newest first, into rs for
''' paged display. The istrue flag marks a default row. Adding with the flag and setting a default
''' both clear the member's other flagged rows first. Page_Loaded closes rs and the connection.
''' </summary>
Public Class user_user_company_pay
	Inherits MemberLoginPage
	Protected rs As Recordset

	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Select Case Trim(Request("Action"))
			Case "SaveAdd"
				SaveAdd()
			Case "SetTrue"
				SetTrue()
			Case "delbank"
				delbank()
		End Select
		rs = DBMS.Execute("select * from Asean_bank where MemberID='" & AppConst.CookieUserID & "' order by id desc")
		' When no page is given, display starts on page 1.
		Dim thispage = AppFun.IsNull(Request("page"), 1)
		rs.PageSize = AppConst.SiteListnum
		' AbsolutePage is set only when there are rows. With no rows it is skipped and the list
		' renders empty.
		If Not rs.EOF Then
			rs.AbsolutePage = thispage
		End If
	End Sub
	Sub SaveAdd()
		Dim banktitle = Trim(Request.Form("banktitle"))
		Dim bankname = Trim(Request.Form("bankname"))
		Dim banktype = Trim(Request.Form("Banktype"))
		Dim banknumber = Trim(Request.Form("banknumber"))
		' The query only supplies an updatable keyset cursor for AddNew. The row it returns is
		' left unchanged.
		Dim rs = DBMS.Execute("select top 1 * from Asean_bank", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
		rs.addnew()
		rs("banktitle").Value = banktitle
		rs("bankname").Value = bankname
		rs("memberID").Value = AppConst.CookieUserID
		rs("Banktype").Value = banktype
		rs("banknumber").Value = banknumber
		Dim istrue = AppFun.IsNull(Request("istrue"), 0)
		' Any existing default is cleared before the new row is saved with istrue=1. This keeps
		' one flagged row for the member.
		If istrue = 1 Then
			DBMS.ExecNonQuery("Update Asean_bank set istrue='0' where istrue='1' and memberID='" & AppConst.CookieUserID & "'")
		End If
		rs("istrue").Value = istrue
		rs.update()
		rs.close()
		rs = Nothing
		Response.Redirect("User_company_pay.aspx")
	End Sub
	Sub SetTrue()
		Dim ID = AppFun.IsNull(Request("ID"), 0)
		If ID = 0 Then
			AppFun.ShowAlertMessage("请指定支持方式!")
		Else
			' The flag is cleared before it is set. If the ID is not one of this member's rows,
			' the second update matches nothing and the member is left with no default.
			DBMS.ExecNonQuery("Update Asean_bank set istrue=0 where istrue=1 and memberID='" & AppConst.CookieUserID & "'")
			DBMS.ExecNonQuery("Update Asean_bank set istrue=1 where ID=" & Val(ID) & " and memberID='" & AppConst.CookieUserID & "'")
			AppFun.ShowAlertMessage("默认支持方式设置成功！", "User_company_pay.aspx", True)
		End If
	End Sub
	Sub delbank()
		' Val turns a missing or non-numeric id into 0. The memberid condition limits the delete
		' to this member's rows.
		DBMS.ExecNonQuery("Delete From Asean_bank Where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and memberid='" & AppConst.CookieUserID & "'")
		AppFun.ShowAlertMessage("支持方式删除成功！", "User_company_pay.aspx", True)
	End Sub

	Protected Sub Page_Loaded()
		rs.Close()
		rs = Nothing
		DBMS.Close()
	End Sub

End Class
