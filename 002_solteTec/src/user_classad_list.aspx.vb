''' <summary>
''' Lists the signed-in member's classified ads, newest adid first, and deletes one when send is
''' Del, matching both the query-string Id and the cookie user id. A missing or zero Id raises an
''' alert and Response.End stops the page. After a deletion the listing query still runs. The
''' recordset is paged by AppConst.SiteListnum and jumps to the requested page only when rows exist.
''' </summary>
Public Class user_User_classad_list
    Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Action,ID
        Action=Request("send")
        If Action="Del" Then
            ID=AppFun.IsNull( Request.QueryString("Id"),0)
            If ID=0 Then
                AppFun.ShowAlertMessage("找不到相应记录！","User_classad_list.aspx",true)
                Response.End()
            End If	
            DBMS.Execute("delete Asean_classad Where uid='"& Replace(AppConst.CookieUserID, "'", "''") & "' And adId=" & CLng(Val(ID)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已成功删除！"");" & vbCrLf & "location='User_classad_list.aspx'" & vbCrLf & "</script>")
        End If
        rs = DBMS.Execute("select * from Asean_classad where uid='" & Replace(AppConst.CookieUserID, "'", "''") & "' order by adid desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim Page 
        page = AppFun.IsNull( Request("page"),1)
        Rs.PageSize = AppConst.SiteListnum
        If Not rs.eof then
            rs.AbsolutePage = cint(Page)
        End If
    End Sub


    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
