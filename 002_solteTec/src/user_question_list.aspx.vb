Imports System.Data.OleDb
Imports System

''' <summary>
''' Shows the member's own feedback entries, newest first and ten per page, and handles deletion
''' when action is "del". Del runs before the list query, so a removed row does not appear in the
''' list. Page_Loaded closes Rs and the connection.
''' </summary>
Public Class user_user_question_list
    Inherits MemberLoginPage
    Protected Rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Request("action") = "del" Then
            Del()
        End If
        Rs = DBMS.Execute("select * from Asean_feedback where uid='" + Replace(AppConst.CookieUserID, "'", "''") + "' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Rs.PageSize = 10
        If Not Rs.EOF Then
            Dim page As Integer
            ' This uses the same clamping as the approved list: an invalid or below-1 page gives
            ' 1, and a page beyond PageCount gives the last page.
            If Not Integer.TryParse(AppFun.IsNull(Request.Item("page"), "1"), page) OrElse page < 1 Then page = 1
            If Rs.PageCount > 0 AndAlso page > Rs.PageCount Then page = Rs.PageCount
            Rs.AbsolutePage = page
        End If
    End Sub

    Public Sub Del()
        Dim id As Object = AppFun.IsNull(Request.QueryString("Id"), 0)
        ' A missing Id defaults to 0 and is reported as not found without any query.
        If id = 0 Then
            AppFun.ShowAlertMessage("找不到相应记录！", "User_question_list.aspx?page=" & Request("page") & "", True)
        Else
            Dim rs1 As Object
            ' The uid condition limits deletion to the caller's own rows, and Val reduces the Id
            ' to its leading number, for example "12abc" becomes 12.
            rs1 = DBMS.Execute("Select id From Asean_feedback Where uid='" + Replace(AppConst.CookieUserID, "'", "''") + "' And Id=" & Val(id), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
            If Not rs1.Eof Then
                rs1.Delete()
                AppFun.ShowAlertMessage("记录删除成功！", "User_question_list.aspx?page=" & Request("page") & "", True)
            Else
                AppFun.ShowAlertMessage("找不到相应记录！", "User_question_list.aspx?page=" & Request("page") & "", True)
            End If
            rs1.Close()
            rs1 = Nothing
        End If
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
