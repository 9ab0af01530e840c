''' <summary>
''' Lists the logged-in member's gallery pictures from Asean_memberpic, newest first, eight per
''' page. When action=del, the delete runs before the query, so a deleted picture is already gone
''' from the list. Because of On Error Resume Next, later errors in the listing are passed over.
''' </summary>
Public Class user_OpenMyPic
    Inherits MemberLoginPage
    Const PurviewLevel = "Member"
    Protected rs, strnum, userid, pageNum, errmsg
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strnum = Request.QueryString("strnum")
        Select Case Request.QueryString("action")
            Case "del"
                Call del()
        End Select
        On Error Resume Next
        Dim Keyword, I_class, disstr
        Keyword = Request("Keyword")
        I_class = IsNull(Request("class"), 0)

        rs = Execute("select * from Asean_memberpic Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' Order By Id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        pageNum = IsNull(Request("page"), 1)
        rs.pagesize = 8
        If Not rs.eof Then
            ' With eight rows per page, page 3 starts at record 17.
            rs.absolutepage = pageNum
        Else
            disstr = "<center><font color='#FF0000'>您的图库还没有图片！</font></center>"
        End If
    End Sub

    Sub del()
        ' Id goes through Val, and the P_Userid condition restricts the delete to the member's own
        ' pictures.
        Execute("delete from Asean_memberpic where id=" & Val(Request.QueryString("id")) & " and P_Userid='" & Replace(CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        rs.Close() : rs = Nothing
        Close()
    End Sub
End Class
