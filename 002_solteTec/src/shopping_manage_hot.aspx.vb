' Lists priced products flagged hot (P_unit=1, P_Unitb=3), latest p_tjtime first, after handling
' the request's action. Action ok charges the owner's D_num balance for the product's promotion
' and sets p_tjunit; action del clears the hot flag and redirects. Page_Loaded closes the listing
' and the connection.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Public Class Admin_shopping_manage_hot
Inherits AdminPurviewPage

Protected rs,LngPage

Public Overrides ReadOnly Property PurviewLevel() As String
  Get
     Return "Shopping"
  End Get
End Property

Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
Dim id,action
    id = Request.QueryString("id")
    action = Request("action")
	
    select case action
    case "del"
    del()
    case "ok"
    Dim rshot,rsjifengset,jifengnum,rs,time1,UserID
	rshot = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
     rsjifengset = DBMS.Execute("select * from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
	  ' The unit cost is products_hot in the first Asean_jifengset row.
	  jifengnum=rsjifengset("products_hot").value
      rsjifengset.close
      rsjifengset = nothing
      time1=rshot("p_dqtime").value
     ' Duration p_dqtime 1, 2, 3, 6 or 12 multiplies the cost by itself, anything else by 1:
     ' products_hot 10 with p_dqtime 6 costs 60, and with 4 costs 10.
     select case time1
     case 1
     jifengnum=jifengnum * 1
	 case 2
     jifengnum=jifengnum * 2
	 case 3
     jifengnum=jifengnum * 3
	 case 6
     jifengnum=jifengnum * 6
	 case 12
     jifengnum=jifengnum * 12
	 case else
     jifengnum=jifengnum * 1
	 end select
     
	 rs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(rshot("p_userid").value & "", "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
     if rs.eof then
	 Response.Write("<script language=javascript>alert('此会员的还没有产生积分!');history.go(-1);</script>")
     Response.end
     elseif rs("D_num").value < jifengnum Then
				Response.Write("<script language=javascript>alert('此会员的积分不够提交本次广告!');history.go(-1);</script>")
				Response.end
     else
            rs("D_num").value = rs("D_num").value - jifengnum
            rs.update()
            rs.close
            rs = nothing
			rshot("p_tjunit").value=1
			rshot.update()
      rshot.close
      rshot = nothing
     end if
	end select
    rs = SqlRecordset.Get("select * from SQL_products where Isprice=1 and P_unit=1 and P_Unitb=3 order by p_tjtime desc", AppConst.SiteListnum, AppFun.IsNull(Request("page"),1))

End Sub


Sub del()
    Dim id,rs
	id=request.QueryString("id")
    rs = DBMS.Execute("select * from Asean_Productscn where id=" & CLng(id) & "", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

     ' P_Unit 1 with P_Unitb 0 keeps the product approved but out of this listing, which needs
     ' P_Unitb=3.
     rs("P_Unit").value=1
	 rs("P_Unitb").value=0
    rs.update ()
    rs.close
    rs = nothing
     MakeHtml.DeleteHtmlPage("Shopping","detail",id,Nothing)
    response.redirect("Shopping_manage_hot.aspx")
End Sub
Protected Sub Page_Loaded()
    rs.close
    rs = Nothing
    DBMS.Close
End Sub

End Class
