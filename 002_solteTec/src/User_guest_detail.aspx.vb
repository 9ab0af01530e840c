Public Class user_User_guest_detail
    Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset
    Protected guestCount As Integer
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim Id As Object
        Id = AppFun.IsNull(Request("id"), 0)
        Rs = DBMS.Execute("SELECT M.M_Name, Ms.Id, Ms.M_Habitus,Ms.M_Read,Ms.M_Title,Ms.M_Encls,Ms.M_Time,Ms.M_info,Ms.M_SendUserid " + _
            "FROM Asean_MemberMsg Ms Left Join Asean_Member M On(Ms.M_SendUserid=M.M_Userid) " + _
            "Where Ms.M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And Ms.id=" & CLng(Id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        If Rs.EOF Then AppFun.ShowErrorMessage("无效的留言ID号！")

        ' 更新短信状态

        DBMS.ExecNonQuery("UPDATE Asean_MemberMsg SET M_Read=1 WHERE id=" & CLng(Id) & " AND M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        ' 统计未读短信
        guestCount = DBMS.ExecScalar("SELECT COUNT(1) FROM Asean_MemberMsg WHERE M_Read=0 AND M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
    End Sub

    Protected Sub WriteEnclsLink()
        Dim totalCount As Integer = 0
        If Not AppFun.IsNull(Rs.Fields("M_Encls").Value) Then
            For Each val As String In Split(Rs.Fields("M_Encls").Value, "|")
                If Not AppFun.IsNull(val) Then
                    Dim ary() As String = val.Split(CChar(":"))
                    Dim linkStr = "<a href=""Msg/" & ary(1) & """ target=""0"">" & ary(0) & "</a><img src=""images/f.gif"" width=""9"" height=""14""><br>"
                    Response.Write(linkStr)
                    totalCount = totalCount + 1
                End If
            Next
        End If

        If totalCount = 0 Then
            Response.Write("此留言未包含附件。")
        End If
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
