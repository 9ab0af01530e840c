Imports System.Text.RegularExpressions
Public Class Admin_Admin_chatmsglist
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Holds the listed messages for the page to read, and is closed in Page_Loaded.
    ''' </summary>
    Protected Rs As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Chatmsg"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim keyword, sqlstr
        ' The delete runs before the list query, so removed rows are already gone from the page
        ' being built.
        If Not AppFun.IsNull(Request("id")) Then
            del()
        End If
        keyword = Request.QueryString("keyword")
        sqlstr = "select * from msg"
        If Not AppFun.IsNull(keyword) Then
            keyword = Replace(keyword, "'", "''")
            ' One keyword is matched against message, both numbers and the IP, with its quotes
            ' doubled so it stays inside the literals.
            sqlstr = sqlstr & " where message like '%" & keyword & "%' or sendnmb like '%" & keyword & "%' or recvnmb like '%" & keyword & "%' or ip like '%" & keyword & "%' "
        End If
        sqlstr = sqlstr & " order by msg_id desc"
        Rs = DBMS.Execute(sqlstr)
        Rs.PageSize = AppConst.SiteListnum
        If Not Rs.EOF Then
            ' The page number defaults to 1 and is set only when there are rows to page through.
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
    End Sub

    Sub del()
        Dim ids As String, id
        ids = Request("id").Trim()
        ' Outer commas are stripped, so ",3,5," becomes "3,5".
        id = ids.Trim(","c)
        If AppFun.IsNull(id) Then
            Exit Sub
        End If
        ' Only comma-separated digit lists reach the IN clause: "3, 5" passes, while "3;5" or
        ' "3,,5" returns without deleting.
        If Not Regex.IsMatch(CStr(id), "^\s*\d+(\s*,\s*\d+)*\s*$") Then
            Exit Sub
        End If
        DBMS.ExecNonQuery("delete from msg where msg_id in(" & id & ")")
    End Sub
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
