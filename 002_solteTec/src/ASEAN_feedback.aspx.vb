' Lists approved feedback entries (pass=1) filtered by optional keywords and positioned on the
' requested page, and on action=send first saves a new entry unless the same user already posted
' that title. Page_Load runs Send before building the list, so the shared rs field is opened,
' closed and cleared by Send and then reassigned to the list recordset. Page_Loaded later closes
' that recordset and the database connection.
Imports System
Imports ADODB
Imports solteTec.DBMS

Public Class Question
    Inherits solteTec.ClientPage
    Protected rs As Recordset
    Protected keyword As String
    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Request("action") = "send" Then
            Send()
        End If

        keyword = Request("keyword")
        Dim sql
        sql = "select * from Asean_feedback where pass=1 "
        If AppFun.NotNull(keyword) Then
            ' Keywords split on spaces and commas, and empty pieces from repeated separators are
            ' skipped. Each term adds its own AND clause with single quotes doubled, so "tea,rice"
            ' needs both terms, each in comment, recontent or title.
            Dim ks As String() = keyword.Split(New Char() {" "c, ","c})
            For Each item As String In ks
                If AppFun.IsNull(item) Then
                    Continue For
                End If
                sql &= String.Format(" and (comment like '%{0}%' or recontent like '%{0}%' or title like '%{0}%')", Replace(item, "'", "''"))
            Next
        End If
        sql &= " order by showye desc, id desc"
        rs = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rs.PageSize = AppConst.SiteListnum
        ' A missing, non-numeric or below-one page number means page 1, one past the end means
        ' the last page; an empty result keeps its position.
        Dim page As Integer
        If Not Integer.TryParse(Request("page"), page) OrElse page < 1 Then page = 1
        If page > rs.PageCount Then page = rs.PageCount
        If Not rs.EOF Then rs.AbsolutePage = page
    End Sub

    Protected Sub Send()
        Dim name = Request.Form("name")
        Dim email = Request.Form("email")
        Dim tel = Request.Form("tel")
        Dim subject = Request.Form("subject")
        Dim content = Request.Form("content")
        ' The user id fills {0} and the escaped subject fills {1}, so the argument order differs
        ' from the placeholder order.
        Dim rsCounts As Object = DBMS.ExecScalar("Select count(1) from Asean_feedback where title='{1}' and uid='{0}'", AppConst.CookieUserID, Replace(subject, "'", "''"))
        If rsCounts > 0 Then
            AppFun.ShowAlertMessage("相同的主题你已经发过了！")
            Exit Sub
        End If
        ' The whole table is opened with a keyset cursor and pessimistic lock only to append one
        ' row through AddNew and Update.
        rs = DBMS.Execute("Select * From Asean_feedback", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)

        rs.AddNew()
        rs.Fields("comment").Value = content
        rs.Fields("sender_email").Value = email
        rs.Fields("f_datetime").Value = DateTime.Now
        rs.Fields("name").Value = name
        rs.Fields("title").Value = subject
        rs.Fields("uid").Value = AppConst.CookieUserID
        rs.Fields("tel").Value = tel
        rs.Update()
        rs.Close()
        rs = Nothing

        AppFun.ShowAlertMessage("成功保存！")
    End Sub

    ''' <summary>
    ''' Expects rs to hold the list recordset assigned in Page_Load.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
