Option Explicit On 
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Public Class user_User_news_list
    Inherits MemberLoginPage

    ''' <summary>
    ''' This holds the member's own articles joined with their category names, paged by SiteListnum.
    ''' </summary>
    Protected Rs As Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myaction, myName, mytype, mypage, sqlstr
        Dim ChannelID, passed, OrderType
        myaction = Me.Request("send")
        ' send=Del deletes one article before the list query runs, so the list below already
        ' reflects the deletion.
        If myaction = "Del" Then
            Dim intId As Object = IsNull(Me.Request.QueryString("Id"), 0)
            If intId = 0 Then
                AppFun.ShowAlertMessage("找不到相应记录！", "User_News_list.aspx", True)
                Me.Response.End()
            End If
            ' The userid condition limits the delete to the member's own rows; an id owned by
            ' someone else deletes nothing, yet the success alert below is still written.
            DBMS.ExecNonQuery("delete Asean_CoNews Where userid='" & Replace(CookieUserID, "'", "''") & "' And id=" & CLng(intId), adOpenKeyset, adLockReadOnly)
            ' The script redirects to the plain list URL, dropping send=Del from the address.
            Me.Response.Write("<script language=javascript>" & vbCrLf & _
              "alert(""记录已成功删除！"");" & vbCrLf & _
              "location='User_News_list.aspx'" & vbCrLf & _
            "</script>")
        End If
        myName = Me.Request.QueryString("K")
        mytype = Me.Request.QueryString("C")
        OrderType = Me.Request.QueryString("Order")
        ChannelID = Me.Request.QueryString("channelid")
        passed = Me.Request.QueryString("passed")
        ' passed goes into the SQL unquoted, so any non-numeric value is discarded and that filter
        ' is skipped.
        If Not IsNumeric(passed) Then passed = ""
        ' Every query starts with the owner filter; each optional condition below is appended with
        ' a leading "and" and a trailing space so the pieces join correctly.
        sqlstr = "select Asean_CoNews.*,Asean_CoNewsbigclass.ClassName from Asean_CoNews left join Asean_CoNewsbigclass on (Asean_CoNewsbigclass.id=Asean_CoNews.BigClassID) where userid='" & Replace(CookieUserID, "'", "''") & "' "
        If passed <> "" Then sqlstr = sqlstr & "and passed=" & passed & " "
        ' CLng converts the category from C to a number before it enters the SQL.
        If mytype <> 0 Then sqlstr = sqlstr & "and Asean_CoNews.BigClassID=" & CLng(mytype) & " "
        If myName <> "" Then
            myName = Replace(myName, "'", "''")
            ' Quotes are doubled so the term stays inside the literals; for K=abc, Title and
            ' keyword match '%abc%' as substrings, while Author and EditAuthor must match 'abc' as
            ' a whole value.
            sqlstr = sqlstr & "and (Asean_CoNews.Title like '%" & myName & "%' or EditAuthor like '" & myName & "' or keyword like '%" & myName & "%' or Author like '" & myName & "') "
        End If
        ' Order=2 sorts by hits; 1 and any other value give the newest id first.
        Select Case OrderType
            Case 1
                sqlstr = sqlstr & "order by Asean_CoNews.id desc"
            Case 2
                sqlstr = sqlstr & "order by hits desc"
            Case Else
                sqlstr = sqlstr & "order by Asean_CoNews.id desc"
        End Select
        Rs = execute(sqlstr, adOpenKeyset, adLockReadOnly)
        ' page defaults to 1; AbsolutePage is set only when rows exist, because ADO raises an
        ' error when it is set on an empty recordset.
        mypage = IsNull(Me.Request("page"), 1)

        Rs.PageSize = SiteListnum
        If Rs.eof = false Then
            Rs.AbsolutePage = CInt(mypage)
        End If
    End Sub

    Protected Overloads Sub Page_Loaded()
        DBMS.close()
    End Sub
End Class
