' Edits one product row in Asean_Productscn. When the request carries send, modify writes the
' posted form fields back to the row and sends the browser two pages back. Otherwise Page_Load
' loads the row named by the query-string id into rs for the form.
Imports AppFun
Public Class Admin_products_manage_edit : Inherits AdminPurviewPage
    Protected rs
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return "Products"
		End Get
	End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		if 	Request("send")<>"" then
			call modify()
		end if
		rs=dbms.execute("select * from Asean_Productscn where id=" & CLng(Request.QueryString("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

	End Sub

	sub modify()
		dim rs
		' A dynamic, pessimistically locked recordset is used so the field assignments below can
		' be saved by update; the class ids come from form inputs s1 and s2.
		rs=dbms.execute("SELECT * from Asean_Productscn where id='" & Replace(Request("id"), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
		rs("P_name").Value=Request.Form("P_name")
		rs("P_pattern").Value=Request.Form("P_pattern")
		rs("P_BigClassId").Value=Request.Form("s1")
		rs("P_SmallClassId").Value=Request.Form("s2")
		rs("P_from").Value=Request.Form("P_from")
		rs("P_Keyword").Value=Request.Form("P_Keyword")
		rs("P_explain").Value=Request.Form("P_explain")
		rs("P_Userid").value=Request.Form("P_Userid")
		rs.update
		rs.close
		rs=nothing
		Response.Write ("<script language=""javascript"">alert(""修改成功！"");history.go(-2)</script>")
	end sub
    Protected Sub Page_Loaded()
        dbms.close
    End Sub

End Class
