' Lists orders from Sql_OrderFrom, newest id first, filtered by an exact input date or by a
' keyword, and deletes the Asean_OrderForm rows named in the query string before listing.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Public Class Admin_shopping_manage_order
Inherits AdminPurviewPage

Protected rs,LngPage 
Protected nowdate,key
Public Overrides ReadOnly Property PurviewLevel() As String
  Get
     Return "Shopping"
  End Get
End Property

Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
Dim id,sql
    id = Request.QueryString("id")

    If id <> "" Then
        del
    End If
	nowdate=Request("nowdate")
    key=Request("key")

	' nowdate takes precedence over key, and with neither all orders are listed; single quotes are
	' doubled before the value goes into the SQL text.
	if nowdate<>"" then
	sql="select * from Sql_OrderFrom where InputTime='" & Replace(nowdate, "'", "''") & "' order by id desc"
    elseif key<>"" then
	 ' The keyword matches as a substring in any of five columns: order number, user name, product
	 ' id, contacter name or address.
	 sql="select * from Sql_OrderFrom where OrderFormNum like '%" & Replace(key, "'", "''") & "%' or UserName like '%" & Replace(key, "'", "''") & "%' or ProductsID like '%" & Replace(key, "'", "''") & "%' or ContacterName like '%" & Replace(key, "'", "''") & "%' or Address like '%" & Replace(key, "'", "''") & "%' order by id desc"
    else
    sql="select * from Sql_OrderFrom order by id desc"
    end if
    rs = SqlRecordset.Get(sql, AppConst.SiteListnum, AppFun.IsNull(Request("page"),1))

End Sub


Sub del()
    Dim id,rs,ii

    id=request.QueryString("id")
	id=split(id,",")
    for ii=0 to ubound(id)

    DBMS.Execute("delete from Asean_OrderForm where id=" & cstr(CLng(id(ii))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	next 
End Sub
Protected Sub Page_Loaded()
    rs.close
    rs = Nothing
    DBMS.Close
End Sub

End Class
