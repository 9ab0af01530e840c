''' <summary>
''' Lists Asean_sendmember rows newest first, one page at a time, and deletes rows when an id list
''' is in the query string. Page_Load opens and positions rs before any delete. Del then redirects
''' to the list, which reloads it. GetMemberId reads the current rs row to look up the matching
''' Asean_member by M_userid. Page_Loaded closes rs if it is set, then the connection.
''' </summary>
Public Class Admin_Member_manage_sq
    Inherits AdminPurviewPage

    Protected rs, LngPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        rs = DBMS.Execute("select * from Asean_sendmember order by id desc", 1, 1)
        LngPage = AppFun.IsNull(Request("page"), 1)
        rs.Pagesize = AppConst.SiteListnum
        ' LngPage defaults to 1. A page value of 0 counts as False, so it is skipped, and so is an
        ' empty recordset.
        If Not rs.Eof AndAlso LngPage Then
            rs.absolutepage = LngPage
        End If

        If Not AppFun.IsNull(Request.QueryString("id")) Then
            Del()
        End If
    End Sub

    Sub Del()
        ' An id of "5,7" runs two deletes, one per id. CLng throws on a non-numeric part, and ids
        ' before it have already been deleted.
        Dim id = Request.QueryString("id"), ids = Split(id, ",")
        Dim i As Integer, sql As String
        For i = 0 To UBound(ids)
            sql = "delete from Asean_sendmember where id=" & CLng(ids(i))
            DBMS.Execute(sql, 1, 1)
        Next
        Response.Redirect("Member_manage_sq.aspx")
    End Sub

    Protected Function GetMemberId()
        Dim M_userid = rs("M_userid").value
        ' Doubling single quotes keeps M_userid one SQL literal. Matching members are ordered by
        ' id descending.
        Return DBMS.ExecScalar("select id,M_userid from Asean_member where M_userid='" & Replace(M_userid & "", "'", "''") & "' order by id desc")
    End Function

    Protected Sub Page_Loaded()
        If rs IsNot Nothing Then
            rs.Close()
            rs = Nothing
        End If
        DBMS.Close()
    End Sub

End Class
