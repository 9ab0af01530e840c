Imports ADODB

Public Class user_user_favorite_website
    Inherits MemberLoginPage

    '声明变量
    Protected Rs   As Recordset

    ''' <summary>
    ''' Add (addnotepad=ok) and delete (send=Del) are checked independently, so both can run in one
    ''' request. The member's bookmark list is always loaded afterwards.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Sql As String
        Dim RsSave 
        Dim Id

        '添加新记录
        If Request("addnotepad") = "ok" Then
            ' A bare table name is passed instead of a SELECT, opening all of Asean_website so
            ' AddNew and Update can append a row.
            RsSave = Execute("Asean_website", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)

            '执行添加模式
            RsSave.addnew
                RsSave("w_userid") = CookieUserID
                RsSave("w_name") = Request.Form("w_name")
                RsSave("w_url") = Request.Form("w_url")
                RsSave("w_sm") = Request.Form("w_sm")
            RsSave.update

            ' The confirmation is inline script that alerts and reloads
            ' User_favorite_website.aspx. The response is not ended, so the delete check and list
            ' query still run.
            Response.Write("<script language=javascript>" & vbCrLf & _
                "alert(""记录已添加成功！"");" & vbCrLf & _
                "location='User_favorite_website.aspx'" & vbCrLf & _
                "</script>")

            RsSave.Close : RsSave = Nothing
        End If

        '处理Delete操作
        If Request("send") = "Del" Then
            Id = IsNull(Request.QueryString("Id"), 0)

            If Id = 0 Then
                Call ShowAlertMessage("找不到相应记录！", "User_favorite_website.aspx", True)
                Response.End()
            End If

            ' Matching w_userid keeps members from deleting each other's bookmarks. An Id that is
            ' not theirs simply removes nothing.
            Call Execute("Delete From Asean_website Where Id=" & Val(Id) & " And w_userid='" & Replace(CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

            Response.Write("<script language=javascript>" & vbCrLf & _
                "alert(""记录已成功删除！"");" & vbCrLf & _
                "location='User_favorite_website.aspx'" & vbCrLf & _
                "</script>")
        End If

        '查询商务库信息
        Sql = "select * from Asean_website where w_userid='" & Replace(CookieUserID, "'", "''") & "' order by id desc"
        ' Only the current member's bookmarks are read, newest id first.
        Rs = Execute(Sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Rs.PageSize = SiteListnum
        ' Pages hold SiteListnum rows, and the requested page defaults to 1. An empty result is
        ' left unpositioned.
        If Not Rs.Eof Then Rs.AbsolutePage = IsNull(Request("page"),1)
    End Sub

    '页面释放函数
    Protected Sub Page_Loaded()
        ' Closes the list opened in Page_Load and then the DBMS object.
        Rs.Close : Rs = Nothing
        Call DBMS.Close()
    End Sub

End Class
