' Lists priced products still awaiting approval (P_unit=0), newest id first, and deletes products
' whose ids arrive in the query string, then redirects back to itself.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Public Class Admin_shopping_manage_nopass
Inherits AdminPurviewPage

Protected rs,LngPage

Public Overrides ReadOnly Property PurviewLevel() As String
  Get
     Return "Shopping"
  End Get
End Property


Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
Dim id

    id = Request.QueryString("id")

    If id <> "" Then
        del
    End If

    rs = SqlRecordset.Get("select * from SQL_products where Isprice=1 and P_unit=0 order by id desc", AppConst.SiteListnum, AppFun.IsNull(Request("page"),1))

End Sub


Sub del()
    Dim id,rs,ii

    id=request.QueryString("id")
	' id may be a comma list: "3,7" deletes products 3 and 7 and each one's generated detail page,
	' and CLng rejects any non-numeric item.
	id=split(id,",")
    for ii=0 to ubound(id)

    DBMS.ExecNonQuery("delete from Asean_Productscn where id=" & cstr(CLng(id(ii))), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    MakeHtml.DeleteHtmlPage("Shopping","detail",CLng(id(ii)),Nothing)
   next 
    response.redirect(Request.Path)
End Sub
Protected Sub Page_Loaded()
    rs.close
    rs = Nothing
    DBMS.Close
End Sub

End Class
