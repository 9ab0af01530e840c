Imports ADODB

Public Class Admin_Admin_votelist
    Inherits AdminPurviewPage

    Protected Rs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Vote"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The action word is read from the "id" query value, while the poll to delete comes from
        ' classid.
        Dim action = LCase(Request.QueryString("id"))

        If action = "del" Then
            ' The delete runs before the list query, so the removed poll is not listed.
            Call Del()
        End If

        Rs = DBMS.Execute("select * from Asean_voteclass order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Rs.PageSize = AppConst.SiteListnum
        ' Page number defaults to 1 and is set only when rows exist, since an empty recordset has
        ' no pages.
        If Not Rs.EOF Then Rs.AbsolutePage = AppFun.IsNull(Me.Request("page"), 1)
    End Sub
    Sub Del()
        ' A missing classid becomes 0.
        Dim id As Integer = AppFun.IsNull(Me.Request("classid"), 0)
        ' The poll's options are removed first, then the poll row itself.
        Call DBMS.Execute("delete from Asean_votelist where class=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Call DBMS.Execute("delete from Asean_voteclass where id=" & id, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        AppFun.ShowAlertMessage("投票删除成功！")
    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
