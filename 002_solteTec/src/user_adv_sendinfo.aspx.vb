''' <summary>
''' Lets a member promote one of their own business-opportunity entries to unit 2 or 3. Page_Load
''' loads the info_tj and info_hot prices into Jrs. For action=add it opens the user's point row and
''' the chosen entry with pessimistic locks. It then checks the balance and slot limits for the
''' unit, deducts the price and saves the new unit and dates. WriteInfoOptions fills the entry
''' selector with the user's unit-1 entries.
''' </summary>
Public Class user_user_adv_sendinfo
Inherits MemberLoginPage

Protected Jrs

Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
	Jrs = DBMS.Execute("select info_tj,info_hot from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	Select Case Request("action")
		Case "add"
			Dim I_unit = Request("I_unit")
			Dim uJrs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
			Dim IJrs = DBMS.Execute("select * from Asean_info where id=" & Val(Request("infoid")) & " and I_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
			' The Finally closes both recordsets on every exit, including the early Response.End
			' calls.
			Try
			If IJrs.eof = True Then
				Response.Write("<script language=""javascript"">alert('对不起，该条商机找不到或可能被删除！');history.go(-1)</script>")
				Response.End()
			End If
			' n1 counts entries already in the requested unit within this entry's small class; n
			' counts them across all classes.
			Dim n1 = DBMS.ExecScalar("select count(id) from Asean_info where I_unit=" & Val(I_unit) & " and I_SmallClassId=" & IJrs("I_SmallClassId").Value)
			Dim n = DBMS.ExecScalar("select count(I_unit) as unit from Asean_info where I_unit=" & Val(I_unit))
			Select Case I_unit
				Case 2
					If uJrs("D_num").Value < Jrs("info_tj").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，发布此广告需要" & Jrs("info_tj").Value & ",您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
					' Unit 2 proceeds with up to 18 existing entries; with 19 it is sold out.
					If n > 18 Then
						Response.Write("<script language=""javascript"">alert('对不起，推荐商机已全部出售！');history.go(-1)</script>")
						Response.End()
					End If
				Case 3
					If uJrs("D_num").Value < Jrs("info_hot").Value Then
						Response.Write("<script language=""javascript"">alert('对不起，您的积分点不够！');history.go(-1)</script>")
						Response.End()
					End If
					' Unit 3 is blocked only when both counts exceed 5. For example, n1 = 6 with n
					' = 9 blocks, but n1 = 3 with n = 9 passes.
					If n1 > 5 AndAlso n > 5 Then
						Response.Write("<script language=""javascript"">alert('对不起，热门推荐商机已全部出售！');history.go(-1)</script>")
						Response.End()
					End If
				Case Else
					Response.Write("<script language=""javascript"">alert('对不起，请选择广告类型！');history.go(-1)</script>")
					Response.End()
			End Select
			' Reached only for units 2 or 3. Unit 3 pays info_hot and unit 2 pays info_tj, so a
			' balance of 100 with info_hot 30 leaves 70.
			If I_unit = 3 Then
				uJrs("D_num").Value = uJrs("D_num").Value - Jrs("info_hot").Value
			Else
				uJrs("D_num").Value = uJrs("D_num").Value - Jrs("info_tj").Value
			End If
			uJrs.update()
			IJrs("I_unit").Value = I_unit
			IJrs("I_tjtime").Value = Now
			IJrs("I_dqtime").Value = Request("I_dqtime")
			IJrs.update()
			Response.Write("<script language=""javascript"">alert('提交成功，我们的工作人员会在一个工作日为您审核！');location.href='user_adv_sendinfo.aspx'</script>")
			Finally
				uJrs.close
				IJrs.close
			End Try
	End Select
End Sub
''' <summary>
''' Writes one option per entry owned by the cookie user whose I_unit is still 1, using the id as
''' the value and the title as the text.
''' </summary>
Protected Sub WriteInfoOptions()
	Dim pRs = DBMS.Execute("select id,I_title from Asean_info where I_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' and I_unit=1", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	Do While Not pRs.eof
		Response.Write("<option value=""" & pRs("Id").Value & """>" & pRs("I_title").Value & "</option>")
		pRs.Movenext
	Loop
	pRs.close
	pRs = Nothing
End Sub
''' <summary>
''' Releases the price recordset opened on every load.
''' </summary>
Protected Sub Page_Loaded()
	Jrs.close
	Jrs = Nothing
	DBMS.Close()
End Sub


End Class
