Option Strict Off
Imports System
Imports ADODB


''' <summary>
''' Only members whose M_Habitus is 6 or higher may change the company site's title, keywords,
''' description, music and colour settings.
''' </summary>
Public Class user_user_website_config
    Inherits MemberLoginPage
    Protected rsc As Object
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The left join keeps the company row even when no member row matches. Single quotes in
        ' the cookie user id are doubled before it is placed in the SQL.
        rsc = DBMS.Execute("select C_mb,C.id,M_Habitus,C_userid,C_webtitle,C_webkeyword,C_webdescription,C_fm,SMT_midi,SMT_color from Asean_Company C left join Asean_Member M on(C.c_userid=M.m_userid) where C.C_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Any level below 6 is sent to the error page. For example, a value of 5 redirects and 6
        ' continues.
        If rsc("M_Habitus").Value < 6 Then
            Response.Redirect("User_system_error.aspx?action=system")
        End If
        ' The save happens only after the level check, and only when send equals "isok".
        If Request.Form("send") = "isok" Then Add()
    End Sub

    Public Sub Add()
        Dim C_webtitle, C_webkeyword, C_webdescription, C_fm, SMT_midi, SMT_color
        C_webtitle = Request.Form("C_webtitle")
        C_webkeyword = Request.Form("C_webkeyword")
        C_webdescription = Request.Form("C_webdescription")
        C_fm = Request.Form("C_fm")
        SMT_midi = Request.Form("SMT_midi")
        SMT_color = Request.Form("SMT_color")
        ' A separate updatable recordset is used for the edit, because rsc is opened read-only.
        ' The update applies to its current row.
        Dim rs : rs = DBMS.Execute("select * from Asean_Company where C_userid='" & Replace(CStr(AppConst.CookieUserID), "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        rs("C_webtitle").Value = C_webtitle
        rs("C_webkeyword").Value = C_webkeyword
        rs("C_webdescription").Value = C_webdescription
        rs("C_fm").Value = C_fm
        rs("SMT_midi").Value = SMT_midi
        rs("SMT_color").Value = SMT_color
        ' A null template name is set to "page1" so that the site generated next has a template.
        If AppFun.IsNull(rs("c_mb").Value) Then
            rs("c_mb").Value = "page1"
        End If
        rs.UPDATE()
        rs.close()
        rs = Nothing
        ' After saving, the script alerts the user and moves the browser to
        ' User_company_html.aspx.
        Response.Write("<script language=""javascript"">alert('网站信息配置成功!点击""确定""自动生成网站！');location.href='User_company_html.aspx'</script>")
    End Sub
    Protected Sub Page_Loaded()
        rsc.close()
        rsc = Nothing
        DBMS.Close()
    End Sub
End Class
