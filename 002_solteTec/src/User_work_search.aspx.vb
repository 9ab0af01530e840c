Imports ADODB
Imports b2b.DBMS
Public Class user_User_work_search
    Inherits MemberLoginPage
    Protected Rs As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The key is trimmed and its single quotes are doubled before it goes into the LIKE
        ' pattern.
        Dim keyword As Object = Replace(Trim(Request("key")), "'", "''")
        ' The key is matched anywhere in iname, so "li" matches "Alice". People whose job is NULL
        ' or empty are left out.
        Rs = DBMS.Execute("select * from person where iname like '%" & keyword & "%' and IsNull(job,'')<>'' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim page = AppFun.IsNull(Request("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        ' A missing page falls back to 1, and it is applied only when some person matched.
        If Not (Rs.EOF) Then Rs.AbsolutePage = CInt(page)
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
