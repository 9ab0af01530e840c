Option Strict Off
Imports ADODB

Public Class user_user_website_link
    Inherits MemberLoginPage
    Protected Rs As Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AppFun.CheckMemberLogin(6, True, True)
        ' With action=del, del runs and redirects, so the list below is only loaded on a request
        ' that has no delete action.
        Select Case Request.QueryString("action")     '获取操作类型
            Case "del" : del()
        End Select
        ' The member's links are listed newest first.
        Rs = DBMS.Execute("Select * from Asean_Userfriendlink Where L_userID='" & Replace(AppConst.CookieUserID, "'", "''") & "' Order by Id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' The page number defaults to 1 when the request has none, and the list is paged 10 rows
        ' at a time.
        Dim pages = AppFun.IsNull(Request("page"), 1)
        Rs.PageSize = 10

    End Sub

    ''' <summary>
    ''' Deletes one of the member's links, then adjusts that member's Asean_jifeng row.
    ''' </summary>
    Public Sub del()
        Dim adc, rs, id : id = CLng(Request.QueryString("id"))
        ' The delete matches on both id and L_userID, so a link owned by another member is left
        ' untouched.
        DBMS.ExecNonQuery("delete Asean_Userfriendlink where id=" & id & " and L_userID='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        ' When no Asean_jifeng row exists, one is created with a one-day window starting now and
        ' the client's IP. Otherwise D_num is lowered by one, for example from 3 to 2.
        If rs.eof Then
            rs.Addnew()
            rs("D_userid").Value = AppConst.CookieUserID
            rs("D_starttime").Value = Now()
            rs("D_endtime").Value = Date.Now.AddDays(1)
            rs("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
            rs.update()
            rs.close()
            rs = nothing
        Else
            rs("D_num").Value = rs("D_num").Value - 1
            rs.update()
            rs.close()
            rs = nothing
        End If
        ' Redirecting without the action parameter reloads a plain list, so a refresh does not
        ' repeat the delete.
        Response.Redirect("user_website_link.aspx")
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
