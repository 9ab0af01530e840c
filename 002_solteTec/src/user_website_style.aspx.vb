Option Strict Off
Imports ADODB

Public Class user_user_website_style
    Inherits MemberLoginPage
    ''' <summary>
    ''' Both fields are Recordsets: rsc holds the level-check query and rs holds the template list.
    ''' </summary>
    Protected rsc, rs As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        rsc = DBMS.Execute("select C_mb,C.id,M_Habitus,C_userid from Asean_Company C left join Asean_Member M on(C.c_userid=M.m_userid) where C.C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' OrElse skips reading M_Habitus when no company row exists, and either case redirects to
        ' the error page.
        If rsc.EOF OrElse rsc("M_Habitus").Value < 6 Then
            Response.Redirect("user_system_error.aspx?action=system")
        End If
        If Request.Form("send") = "isok" Then Add()
        ' Templates are listed newest first, eight per page.
        rs = DBMS.Execute("select id, T_templet, T_files, T_other, T_unit, T_pic from Asean_webtemplet order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rs.PageSize = 8
    End Sub

    Public Sub Add()
        ' This local rsc shadows the field, so the field still holds the level-check recordset
        ' that Page_Loaded closes.
        Dim mb, Strpower, rsc
        mb = Request.Form("mb")
        ' An empty choice falls back to "page1", the same default the config page applies.
        If mb = "" Then mb = "page1"
        Strpower = Request.Form("Strpower")
        rsc = DBMS.Execute("select * from Asean_Company where C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        rsc("C_mb").Value = mb
        rsc.UPDATE()
        rsc.close()
        rsc = Nothing
        Response.Write("<script language=""javascript"">alert('网站模板修改成功!点击自动生成网站！');location.href='User_company_html.aspx'</script>")
    End Sub
    Protected Sub Page_Loaded()
        rsc.close()
        rsc = Nothing
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
