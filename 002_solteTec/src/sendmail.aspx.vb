Imports ADODB
Public Class Admin_Member_sendmail
    Inherits AdminPurviewPage

    ''' <summary>
    ''' groupid is the member level being listed; it defaults to 0.
    ''' </summary>
    Protected Rs As Recordset, groupid

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        groupid = AppFun.IsNull(Request.QueryString("groupid"), 0)
        ' Val keeps the level numeric. Members with an empty email, or with one of three fixed
        ' placeholder emails, are left out.
        Rs = DBMS.Execute("select id,M_name,M_Email,M_userid from Asean_Member where M_Habitus=" & Val(groupid) & " and M_email<>'1@1.com' and M_email<>'dd@163.com' and M_email<>'123@123.cn' and M_email<>'' order by M_Habitus desc", 1, 1)
        Rs.Pagesize = AppConst.SiteListnum
        ' Moves to the requested page (default 1) only when at least one member matched.
        If Not Rs.Eof Then Rs.absolutepage = AppFun.IsNull(Request("page"), 1)
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
