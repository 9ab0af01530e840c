''' <summary>
''' Lists the logged-in member's expo records and deletes one of them when send=Del. The delete runs
''' first and writes a script alert that reloads the list, and the page then builds a query joined
''' to Asean_expobigclass for the class name, narrowed by optional passed, class and keyword values
''' and sorted by id or hits. The read-only keyset recordset is paged by AppConst.SiteListnum and
''' left open in Rs for the markup, with Page_Loaded closing the connection.
''' </summary>
Public Class user_User_Expo_list
    Inherits MemberLoginPage


    Protected Rs As ADODB.Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DelId, ClassID, Key, Order, channelid, sql, CurrentPage, Passed
        Select Case Me.Request("send")
            Case "Del"
                ' A missing Id becomes 0, which shows a not-found alert and ends the response
                ' before any delete.
                DelId = AppFun.IsNull(Me.Request.QueryString("Id"), 0)
                If DelId = 0 Then
                    AppFun.ShowAlertMessage("找不到相应记录！", "User_expo_list.aspx", True)
                    Response.End()
                End If
                ' The member id and the record id both filter the delete, so only the member's own
                ' row is removed, and quotes in the cookie value are doubled for the SQL literal.
                DBMS.execNonQuery("delete Asean_expo Where userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' And id=" & Val(DelId), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
                Response.Write("<script language=javascript>" & vbCrLf & _
                    "alert(""记录已成功删除！"");" & vbCrLf & _
                    "location='User_expo_list.aspx'" & vbCrLf & _
                    "</script>")
        End Select
        Key = Me.Request.QueryString("K")
        ClassID = Me.Request.QueryString("C")
        Order = Me.Request.QueryString("Order")
        channelid = Me.Request.QueryString("channelid")
        Passed = Me.Request.QueryString("passed")
        Sql = "select Asean_expo.*,Asean_expobigclass.ClassName from Asean_expo left join Asean_expobigclass on (Asean_expobigclass.id=Asean_expo.BigClassID) where " _
                & "userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' "

        ' Any non-empty passed value goes through Val, so passed=abc filters on passed=0.
        If Passed <> "" Then
            Sql = Sql & "and passed=" & Val(Passed) & " "
        End If
        ' A C value of 0 or non-numeric text keeps all classes.
        If Val(CStr(ClassID)) <> 0 Then
            Sql = Sql & "and Asean_expo.BigClassID=" & Val(ClassID) & " "
        End If
        If Key <> "" Then
            Key = Replace(Key, "'", "''")
            ' Title and keyword match as substrings, while EditAuthor and Author match only the
            ' whole text because no wildcards surround Key there.
            Sql = Sql & "and (Asean_expo.Title like '%" & Key & "%' or EditAuthor like '" & Key & "' or keyword like '%" & Key & "%' or Author like '" & Key & "') "
        End If
        ' Order 2 sorts by hits, and 1 or other numeric values sort by id, newest first.
        Select Case Order
            Case 1
                Sql = Sql & "order by Asean_expo.id desc"
            Case 2
                Sql = Sql & "order by hits desc"
            Case Else
                Sql = Sql & "order by Asean_expo.id desc"
        End Select
        Rs = DBMS.Execute(Sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' A missing page parameter means page 1.
        CurrentPage = AppFun.IsNull(Me.Request("page"), 1)
        Rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when rows exist, because an empty recordset has no page to move
        ' to.
        If Not Rs.EOF Then Rs.AbsolutePage = CurrentPage
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
