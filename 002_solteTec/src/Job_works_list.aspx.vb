''' <summary>
''' Lists work records, filtered by a search key, for admins who hold the "Jobs" right. A delete by
''' uname can run before the list query. Page_Load builds the paged recordset Rs that the page
''' reads, and Page_Loaded closes it and then the connection.
''' </summary>
Public Class Admin_Job_works_list
    Inherits AdminPurviewPage
    Protected Rs As ADODB.Recordset
    Protected key

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Jobs"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        key = Trim(Request("key"))
        If Request("del") <> "" Then
            DBMS.Execute("delete  from Asean_works where uname='" & Replace(Request("del"), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End If
        ' Single quotes are doubled so the key stays inside each LIKE literal. An empty key
        ' matches every row.
        Rs = DBMS.Execute("select * from SQL_works where uname like '%" & Replace(key, "'", "''") & "%' or cname like '%" & Replace(key, "'", "''") & "%' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Not Rs.EOF Then
            Rs.PageSize = AppConst.SiteListnum
            Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
