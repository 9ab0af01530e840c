Option Explicit On 
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Public Class user_user_notepad_list
    Inherits MemberLoginPage

    ''' <summary>
    ''' This holds the member's notes, newest first, paged by SiteListnum.
    ''' </summary>
    Protected Rs As Recordset
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim activeRs As Object
        If Me.Request("addnotepad") = "ok" Then
            ' On an addnotepad=ok request, the table is opened by name with a dynamic pessimistic
            ' cursor so one note can be appended.
            activeRs = execute("Asean_Notepad", adOpenDynamic, adLockPessimistic)
            activeRs.addnew
            activeRs("userid") = CookieUserID
            activeRs("title") = Me.Request.Form("title")
            activeRs("class") = Me.Request.Form("selectclass")
            activeRs("info") = Me.Request.Form("info")
            ' The remind column takes the form field named aa.
            activeRs("remind") = Me.Request.Form("aa")
            activeRs("remindtime") = Me.Request.Form("remindtime")
            activeRs("datatime") = Now
            ' The insert date is also split into separate year, month and day columns beside the
            ' full timestamp in datatime.
            activeRs("addyear") = Year(Now)
            activeRs("addmonth") = Month(Now)
            activeRs("addday") = Day(Now)
            activeRs.update
            ' The alert script is written into the response, and the page still goes on to build
            ' the list below.
            Me.Response.Write("<script language=javascript>" & vbCrLf & _
            "alert(""记录已添加成功！"");" & vbCrLf & _
            "location='User_notepad_list.aspx'" & vbCrLf & _
          "</script>")
            activeRs.close
            activeRs = Nothing
        End If

        If Me.Request("send") = "Del" Then
            Dim intId As Object = IsNull(Me.Request.QueryString("Id"), 0)
            If intId = 0 Then
                AppFun.ShowAlertMessage("找不到相应记录！", "User_notepad_list.aspx", True)
                Me.Response.End()
            End If
            ' Both id and userid must match, so another member's note is left untouched while the
            ' success alert is still shown.
            DBMS.Execute("Delete From Asean_Notepad Where Id=" & CLng(intId) & " and userid='" & Replace(CookieUserID, "'", "''") & "'", adOpenKeyset, adLockReadOnly)
            Me.Response.Write("<script language=javascript>" & vbCrLf & _
             "alert(""记录已成功删除！"");" & vbCrLf & _
             "location='User_notepad_list.aspx'" & vbCrLf & _
         "</script>")
        End If

        Rs = execute("select * from Asean_Notepad where userid='" & Replace(CookieUserID, "'", "''") & "' order by id desc", adOpenKeyset, adLockReadOnly)
        Rs.PageSize = SiteListnum
        If Rs.eof = false Then
            ' AbsolutePage is set only when rows exist; the page number comes from the request,
            ' with 1 as the fallback.
            Rs.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
        End If
    End Sub

    Protected Overloads Sub Page_Loaded()
        DBMS.close()
    End Sub
End Class
