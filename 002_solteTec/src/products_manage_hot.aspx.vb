' Manages products flagged P_Unitb=3. It lists them and lets an admin revoke one with del or
' approve one with ok. Approval takes a cost from the owner's D_num in Asean_jifeng, priced as the
' products_hot setting times the product's p_dqtime, then sets p_tjunit to 1. Revoking resets
' P_Unit and P_Unitb and removes the detail page. Both actions redirect back here.
Imports Ads
Imports AppFun
Imports AppConst
Public Class Admin_products_manage_hot : Inherits AdminPurviewPage
	Protected LngPage As Object, Rs as SqlRecordset
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return "Products"
		End Get
	End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		on error resume next
		dim id,action
		id=Request.QueryString("id")
		action=Request("action")
		select case action
		case "del"
			call del()
		end select
		if action="ok" then
			dim rsPoints,rsjifeng,jifengset,Pline
            rsjifeng = dbms.execute("select * from Asean_Productscn where id=" & CLng(id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
            jifengset = dbms.execute("select * from Asean_jifengset", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
			Pline = jifengset("products_hot").value
			jifengset.close
			jifengset=nothing
			dim Ptime
			Ptime=rsjifeng("p_dqtime").value
			' A p_dqtime of 1, 2, 3, 6 or 12 multiplies the base cost, and any other value is
			' charged as 1. For example, products_hot 10 with p_dqtime 6 costs 60.
			select case Ptime
			case 1
				Pline=Pline*1
			case 2
				Pline=Pline*2
			case 3
				Pline=Pline*3
			case 6
				Pline=Pline*6
			case 12
				Pline=Pline*12
			case else
				Pline=Pline*1
			end select
			rsPoints=dbms.execute("select * from Asean_jifeng where D_userid='" & Replace(rsjifeng("p_userid").value & "", "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
			' If the product's P_Userid has no Asean_jifeng row, or its D_num is below the cost,
			' an alert with back navigation is written and Response.End stops the page.
			if rsPoints.eof then
				rsPoints.close
				rsjifeng.close
				response.write ("<script language=javascript>alert('此会员的还没有产生积分!');history.go(-1);</script>")
				response.end 
			else
			if rsPoints("D_num").value < pline then
				rsPoints.close
				rsjifeng.close
				response.write ("<script language=javascript>alert('此会员的积分不够提交本次广告!');history.go(-1);</script>")
				response.end  
			else
				' The reduced D_num is saved first, and only then is the product marked with
				' p_tjunit=1.
				rsPoints("D_num").value=rsPoints("D_num").value-pline
				rsPoints.update
				rsPoints.close
				rsPoints=nothing
			rsjifeng("p_tjunit").value=1
			rsjifeng.update
			rsjifeng.close
			rsjifeng=nothing
			response.Redirect("products_manage_hot.aspx")
			end if
			end if
		end if 
        Rs = SqlRecordset.Get("select * from SQL_products where Isprice=0 and P_unit=1 and P_Unitb=3 order by id desc", SiteListnum, IsNull(Request("page"), 1),"id")
    End Sub

	sub del()
		dim id,rsProduct
		id=Request.QueryString("id")
        rsProduct = dbms.execute("select * from Asean_Productscn where id=" & CLng(id) & "", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		rsProduct("P_Unit").value=1
		rsProduct("P_Unitb").value=0
		rsProduct.update
		rsProduct.close 
		rsProduct=nothing	    
		MakeHtml.DeleteHtmlPage("Products","detail",id,nothing)
		response.Redirect("products_manage_hot.aspx")
	End sub
    Protected Sub Page_Loaded()
		Rs.Close
		Rs = Nothing
		DBMS.Close
	End sub

End Class
