Imports ADODB
Imports b2b.DBMS

Public Class user_User_work_favorite
    Inherits MemberLoginPage
    Protected Rs As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Buffering keeps the output unsent, so the redirect in del can still replace the
        ' response.
        Me.Response.Buffer = True
        Dim action, page
        action = Me.Request.QueryString("action")
        ' When action=del, del runs and redirects before the list query below.
        If action = "del" Then del()
        Rs = DBMS.Execute("select * from Sql_cfavorite where uname='" & AppConst.CookieUserID & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' A missing page falls back to 1. CInt converts it when it is applied below.
        page = AppFun.IsNull(Me.Request.Item("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        ' Paging is applied only when the query returned rows.
        If Not Rs.EOF Then Rs.AbsolutePage = CInt(page)
    End Sub

    Sub del()
        ' A missing id becomes 0. The uname condition limits the delete to the current member's
        ' own favorites.
        DBMS.ExecNonQuery("delete cfavorite where fuid=" & Val(AppFun.IsNull(Me.Request.QueryString("id"), 0)) & " and uname='" & AppConst.CookieUserID & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Response.Redirect("user_work_favorite.aspx")
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
