' Lists a member's pictures from Asean_memberpic, eight per page, newest first. When action is
' "del", it first deletes one picture by id. Page_Load builds the read-only recordset in rs for
' the markup. Page_Loaded then closes that recordset and the connection, so it depends on
' Page_Load having set rs.
Imports AppFun,AppConst
Public Class Admin_OpenMyPic:Inherits AdminPurviewPage
    Protected rs,strnum,userid,pageNum,errmsg
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return "Member"
		End Get
	End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		strnum=Request.QueryString("strnum")
		userid=Request.QueryString("userid")
        select case Request.QueryString("action")
        case "del"
		call del()
        end select
		on error resume next
		dim key,class_,sql
		key=Request("Keyword")
		class_=isNull(request("class"),0)

		' Single quotes in userid are doubled so the value stays inside the SQL string literal.
		sql="select * from Asean_memberpic Where P_Userid='" & Replace(userid & "", "'", "''") & "' Order By Id desc"
		rs=dbms.execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		pageNum=isNull(request("page"),1)
		rs.pagesize=8
		if not rs.eof then
		rs.AbsolutePage=pageNum
		else
		errmsg="<center><font color='#FF0000'>您的图库还没有图片！</font></center>"
		end if
    End Sub

	sub del()
		dbms.execute("delete from Asean_memberpic where id=" & CLng(Request.QueryString("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	end sub
	Protected Sub Page_Loaded()
		rs.close
		rs=nothing
		dbms.close
	End Sub
End Class
