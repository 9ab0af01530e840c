''' <summary>
''' Edits one of the member's payment records, chosen by id. On Action=SaveAdd it overwrites the
''' fields and can make the record the default, then returns to the list page. Otherwise it loads
''' the record into rs for the form. Page_Loaded closes rs and the connection.
''' </summary>
Public Class user_user_company_payedit
	Inherits MemberLoginPage
	Protected rs As ADODB.Recordset

	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Select Case Trim(Request("Action"))
			Case "SaveAdd"
				SaveAdd()
		End Select
		rs = DBMS.Execute("select * from Asean_bank where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and memberID='" & AppConst.CookieUserID & "'")
	End Sub
	Sub SaveAdd()
		Dim banktitle = Trim(Request.Form("banktitle"))
		Dim bankname = Trim(Request.Form("bankname"))
		Dim banktype = Trim(Request.Form("Banktype"))
		Dim banknumber = Trim(Request.Form("banknumber"))
		Dim istrue = AppFun.IsNull(Request("istrue"), 0)
		Dim rs = DBMS.Execute("select * from Asean_bank where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and memberID='" & AppConst.CookieUserID & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
		' An id that is missing, or that belongs to another member, finds no row. The page then
		' goes back to the list without changing anything.
		If rs.EOF Then
			rs.close()
			rs = Nothing
			Response.Redirect("User_company_pay.aspx")
			Exit Sub
		End If
		rs("banktitle").Value = banktitle
		rs("bankname").Value = bankname
		rs("memberID").Value = AppConst.CookieUserID
		rs("Banktype").Value = banktype
		rs("banknumber").Value = banknumber
		rs.update()
		rs.close()
		rs = Nothing

		' The default flag is handled after the field update. With istrue=0, an existing default
		' flag is left as it is, so an edit never removes the default.
		If istrue = 1 Then
			DBMS.ExecNonQuery("Update Asean_bank set istrue='0' where istrue='1' and memberID='" & AppConst.CookieUserID & "'")
			DBMS.ExecNonQuery("Update Asean_bank set istrue='1' where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and memberID='" & AppConst.CookieUserID & "'")
		End If
		Response.Redirect("User_company_pay.aspx")
	End Sub

	Protected Sub Page_Loaded()
		rs.Close()
		rs = Nothing
		DBMS.Close()
	End Sub

End Class
