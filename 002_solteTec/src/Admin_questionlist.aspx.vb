' Lists Asean_feedback rows newest first, one page at a time, after optionally applying a bulk
' action chosen by the send value. Each action takes a comma-separated id list and runs one
' statement per id: delete the row, set pass to 1, or set showye to 1. The actions run before the
' list query, so the page already reflects their changes.
Partial Public Class Admin_Admin_questionlist
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Guestbook"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Select Case Me.Request("send")
            Case "del"
                del()
            Case "check"
                check()
            Case "ontop"
                ontop()
        End Select
        Rs = DBMS.Execute("select * from Asean_feedback order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            ' The page comes from the page value and defaults to 1; it is set only when rows
            ' exist. With 25 rows and a page size of 10, page 3 holds rows 21 to 25.
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If

    End Sub
    Public Sub del()
        Dim id As Object = Request("id")
        If AppFun.IsNull(id) Then
            AppFun.ShowAlertMessage("你未选中任何信息！")
            Exit Sub
        End If
        ' Splitting "3,7" runs two statements, one for id 3 and one for id 7. A trailing comma
        ' produces an empty part, and CLng throws on it.
        Dim arr As Object = Split(CStr(id), ",")
        For Each sid As Object In arr
            DBMS.ExecNonQuery("delete from Asean_feedback where id=" & CLng(sid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
    End Sub
    Public Sub check()
        Dim id As Object = Request("id")
        If AppFun.IsNull(id) Then
            AppFun.ShowAlertMessage("你未选中任何信息！")
            Exit Sub
        End If
        Dim arr As Object = Split(CStr(id), ",")
        For Each sid As Object In arr
            DBMS.ExecNonQuery("update Asean_feedback set pass=1 where id=" & CLng(sid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
    End Sub
    Public Sub ontop()
        ' Unlike del and check, this action reads the id list only from the posted form.
        Dim id As Object = Request.Form("id")
        If AppFun.IsNull(id) Then
            AppFun.ShowAlertMessage("你未选中任何信息！")
            Exit Sub
        End If
        Dim arr As Object = Split(CStr(id), ",")
        For Each sid As Object In arr
            DBMS.ExecNonQuery("update Asean_feedback set showye=1 where id=" & CLng(sid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
